/*
 * Converts objects to JSON and back with Newtonsoft.Json, with guards around both directions.
 * Serializing a default value yields an empty string, and "{}" can optionally become "null".
 * Deserializing returns default(T) for empty input or input that fails a bracket check and a trial
 * parse.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace EldaZo.Application.Helpers
{
    /// <summary> 
    /// Json Helper. 
    /// Demo
    ///    Entity => Json => Entity
    ///    string jsonData = JsonHelper.FromClass(new { Sl =1, Name = "Json Helper" }); 
    ///    var demo = JsonHelper.ToClass<T>(jsonData); 
    /// </summary> 
    internal sealed class JsonHelper
    {
        /// <summary> 
        /// entity data to json 
        /// </summary> 
        public static string FromClass<T>(T data, bool isEmptyToNull = false, JsonSerializerSettings jsonSettings = null)
        {
            var result = string.Empty;
            // Default values are skipped: FromClass(0) and FromClass<object>(null) both return ""
            // rather than "0" or "null".
            if (!EqualityComparer<T>.Default.Equals(data, default(T)))
            {
                result = JsonConvert.SerializeObject(data, jsonSettings);
            }

            if (!isEmptyToNull)
            {
                return result;
            }

            // Only an exact "{}" is mapped to "null"; an empty string from a default value stays
            // "" even when isEmptyToNull is true.
            if (result != "{}")
            {
                return result;
            }
            else
            {
                return "null";
            }
        }

        /// <summary> 
        /// json data to entity object, 
        /// </summary> 
        public static T ToClass<T>(string data, JsonSerializerSettings jsonSettings = null)
        {
            // Null, empty or rejected input returns default(T). Valid JSON whose shape does not
            // fit T can still make JsonConvert throw.
            T result = default(T);
            if (!string.IsNullOrEmpty(data))
            {
                if (IsValidJson(data))
                {
                    if (jsonSettings == null)
                    {
                        result = JsonConvert.DeserializeObject<T>(data);
                    }
                    else
                    {
                        result = JsonConvert.DeserializeObject<T>(data, jsonSettings);
                    }
                }
            }

            return result;
        }

        /// <summary> 
        /// string vaild JSON 
        /// </summary> 
        private static bool IsValidJson(string strInput)
        {
            strInput = strInput.Trim();
            // Only objects and arrays pass, so a bare value is rejected: ToClass<int>("42")
            // returns 0. Surrounding whitespace is trimmed first.
            if ((strInput.StartsWith("{") && strInput.EndsWith("}")) || //For object 
                (strInput.StartsWith("[") && strInput.EndsWith("]")))
            {
                //For array 
                try
                {
                    // A trial parse confirms the text is well-formed; a parse failure is written
                    // to the console and reported as false.
                    Newtonsoft.Json.Linq.JToken.Parse(strInput);
                    return true;
                }
                catch (JsonReaderException jex)
                {
                    //Exception in parsing json 
                    System.Console.WriteLine(jex.Message);
                    return false;
                }
                catch (Exception ex) //some other exception 
                {
                    System.Console.WriteLine(ex.ToString());
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
    }
}
