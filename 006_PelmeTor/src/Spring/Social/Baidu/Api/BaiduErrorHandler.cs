/*
 * Handles HTTP error responses for the Baidu REST client by passing them unchanged to Spring's
 * DefaultResponseErrorHandler.
 */
using System;
using Spring.Http;
using Spring.Http.Converters;
using Spring.Http.Converters.Json;
using Spring.Http.Client;
using Spring.Rest.Client;
using Spring.Rest.Client.Support;

namespace Spring.Social.Baidu.Api
{
    class BaiduErrorHandler : DefaultResponseErrorHandler
    {
        public override void HandleError(Uri requestUri, HttpMethod requestMethod, IClientHttpResponse response)
        {
            base.HandleError(requestUri, requestMethod, response);
        }
    }
}
