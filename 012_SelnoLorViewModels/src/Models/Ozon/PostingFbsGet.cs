namespace SelnoLor.Models.Ozon.PostingFbsGet
{
    /// <summary>The body of POST /v3/posting/fbs/get.</summary>
    public class postingv3GetFbsPostingRequest
    {
        public string posting_number;
        public postingv3FbsPostingWithParams with;
    }

    /// <summary>The blocks the posting comes with, as for the list.</summary>
    public class postingv3FbsPostingWithParams : PostingFbsListV3.postingv3FbsPostingWithParams
    {
        public postingv3FbsPostingWithParams(bool analyticsData, bool barcodes, bool financialData, bool translit) : base(analyticsData, barcodes, financialData, translit) { }
    }

    /// <summary>The answer; result is null when the marketplace has no such posting or refused the request.</summary>
    public class postingv3GetFbsPostingResponse
    {
        public postingv3FbsPosting result;
    }
}
