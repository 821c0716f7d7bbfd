/*
 * Describes the JSON body and answer of the FBS posting list call; the fields keep their
 * snake_case names so that they serialize under the names as written. The request holds a filter,
 * a page given as limit and offset, a sort direction and the blocks to include. The with-params
 * type also serves as the base of the single-posting request's. The answer's result holds one page
 * of postings, and has_next says whether more follow.
 */
using System.Collections.Generic;

namespace SelnoLor.Models.Ozon.PostingFbsListV3
{
    /// <summary>The body of POST /v3/posting/fbs/list.</summary>
    public class postingv3GetFbsPostingListRequest
    {
        public string dir;
        public postingv3GetFbsPostingListRequestFilter filter;
        /// <summary>
        /// limit is the page size; offset is how many postings to skip.
        /// </summary>
        public long limit;
        public long offset;
        public postingv3FbsPostingWithParams with;
    }

    /// <summary>Which postings the list holds: those in process between since and to, of a status.</summary>
    public class postingv3GetFbsPostingListRequestFilter
    {
        public List<long> delivery_method_id;
        /// <summary>
        /// Nullable, so a missing order id is left out when nulls are ignored.
        /// </summary>
        public long? order_id;
        public List<long> provider_id;
        /// <summary>
        /// since and to are sent exactly as given, so the caller sets their format.
        /// </summary>
        public string since;
        public string to;
        public string status;
        public List<long> warehouse_id;

        public postingv3GetFbsPostingListRequestFilter(List<long> deliveryMethodId, long? orderId, List<long> providerId, string since, string to, string status, List<long> warehouseId)
        {
            delivery_method_id = deliveryMethodId;
            order_id = orderId;
            provider_id = providerId;
            this.since = since;
            this.to = to;
            this.status = status;
            warehouse_id = warehouseId;
        }
    }

    /// <summary>The blocks each posting comes with.</summary>
    public class postingv3FbsPostingWithParams
    {
        public bool analytics_data;
        public bool barcodes;
        public bool financial_data;
        public bool translit;

        public postingv3FbsPostingWithParams(bool analyticsData, bool barcodes, bool financialData, bool translit)
        {
            analytics_data = analyticsData;
            this.barcodes = barcodes;
            financial_data = financialData;
            this.translit = translit;
        }
    }

    /// <summary>The answer; result is null when the marketplace refused the request.</summary>
    public class postingv3GetFbsPostingListResponse
    {
        /// <summary>
        /// Null when the facade answers a refused call with an empty instance.
        /// </summary>
        public postingv3GetFbsPostingListResponseResult result;
    }

    public class postingv3GetFbsPostingListResponseResult
    {
        /// <summary>
        /// Stays empty, not null, when the answer has no postings member.
        /// </summary>
        public List<postingv3FbsPosting> postings = new List<postingv3FbsPosting>();
        /// <summary>
        /// When this is true, raise offset by limit: for example, offset 0 with limit 100 gives
        /// next offset 100.
        /// </summary>
        public bool has_next;
    }
}
