/*
 * Holds endpoint settings and HttpClient extension helpers that send synchronous JSON GET, POST,
 * PUT and DELETE requests to BASE_URL plus a relative path. Each helper blocks on the async call
 * with GetAwaiter().GetResult(), checks the status, and parses the body with Json.NET. Every
 * exception, whether from the network, a non-success status or parsing, is caught, and the helper
 * returns null, default(T) or false instead. BASE_URL is mutable static state shared by all
 * helpers and can be replaced through Translation.SetBaseUrl.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
namespace Translation;

public static class SolvoliaService
{
    /// <summary>
    /// Paths are appended without a separator, so this value must end with a slash for
    /// "TranslationDict" to form a valid URL.
    /// </summary>
    public static string BASE_URL = "https://service.example/api/v1/";
    public static bool UserIsAdmin { get; private set; }

    public const string AUTHENTICATE = "Authentication/authenticate";

    public const string TEMPLATE_API = "TemplateDefinition";
    public const string TEMPLATE_CONTENT_API = "DownloadTemplateDefinitionContent";

    public static string TRANSLATE_DEEPL_API = "https://api.deepl.com/v1/translate";

    public const string TRANSLATE_REQUEST_API = "TranslationRequest";

    public const string TRANSLATION_DICTIONARY_API = "TranslationDict";

    #region HTTP

    /// <summary>
    /// Returns null when the client is null or any step fails; an empty JSON array yields an empty
    /// list.
    /// </summary>
    public static List<T> GetRemoteEntities<T>(this HttpClient client, string apiName)
    {
        List<T> result = null;
        if (client != null)
        {
            try
            {
                // Fetch all data
                HttpResponseMessage response = client.GetAsync(BASE_URL + apiName).GetAwaiter().GetResult();
                // Throws on a non-success status, and the catch below turns that into a null
                // result.
                _ = response.EnsureSuccessStatusCode();

                // Parse all data
                result = JsonConvert.DeserializeObject<List<T>>(response.Content.ReadAsStringAsync().GetAwaiter().GetResult());
            }
            catch (Exception e)
            {
            }
        }

        return result;
    }

    public static T GetRemoteEntity<T>(this HttpClient client, string apiPath)
    {
        // Stays default only on the failure path, because a successful request returns from inside
        // the try.
        T entity = default;

        if (client != null)
        {
            try
            {
                // Fetch all data
                HttpResponseMessage response = client.GetAsync(BASE_URL + apiPath).GetAwaiter().GetResult();
                _ = response.EnsureSuccessStatusCode();

                // Parse 
                return JsonConvert.DeserializeObject<T>(response.Content.ReadAsStringAsync().GetAwaiter().GetResult());
            }
            catch (Exception e)
            {
            }
        }

        return entity;
    }

    public static T PostToRemote<T>(this HttpClient client, string apiPathPart, object data)
    {
        T result = default;

        if (client != null)
        {
            try
            {
                // The payload is serialized with Json.NET default settings and sent as a UTF-8
                // JSON body.
                StringContent jsonData = new StringContent(JsonConvert.SerializeObject(data), Encoding.UTF8, "application/json");

                // Update
                HttpResponseMessage response = client.PostAsync(BASE_URL + apiPathPart, jsonData).ConfigureAwait(false).GetAwaiter().GetResult();
                _ = response.EnsureSuccessStatusCode();

                // Parse and return response
                result = JsonConvert.DeserializeObject<T>(response.Content.ReadAsStringAsync().GetAwaiter().GetResult());
            }
            catch (Exception e)
            {
            }
        }

        // For a reference type, null means either a failed request or a body that deserialized to
        // null; callers cannot tell these apart.
        return result;
    }

    public static T PutToRemote<T>(this HttpClient client, string apiPathPart, object data)
    {
        T result = default;

        if (client != null)
        {
            try
            {
                StringContent jsonData = new StringContent(JsonConvert.SerializeObject(data), Encoding.UTF8, "application/json");

                // Update
                HttpResponseMessage response = client.PutAsync(BASE_URL + apiPathPart, jsonData).GetAwaiter().GetResult();

                _ = response.EnsureSuccessStatusCode();

                // Parse and return response
                result = JsonConvert.DeserializeObject<T>(response.Content.ReadAsStringAsync().GetAwaiter().GetResult());
            }
            catch (Exception e)
            {
            }
        }

        return result;
    }

    public static bool DeleteFromRemote(this HttpClient client, string apiName, Guid id)
    {
        // The Guid is written in its default hyphenated form after the API name.
        string apiPath = $"{apiName}/{id.ToString()}";
        bool result = false;
        if (client != null)
        {
            try
            {
                // Delete
                HttpResponseMessage response = client.DeleteAsync(BASE_URL + apiPath).GetAwaiter().GetResult();

                _ = response.EnsureSuccessStatusCode();

                // A non-success status has already thrown on the line above, so result becomes
                // true only for a success status and otherwise stays false.
                if (response.IsSuccessStatusCode)
                {
                    result = true;
                }
            }
            catch (Exception e)
            {
            }
        }

        return result;
    }
    #endregion
}
