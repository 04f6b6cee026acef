/*
 * Extends the Spring JSON converter so that responses labelled text/html are also parsed as JSON,
 * alongside its default media types.
 */
using Spring.Http;
using Spring.Http.Converters.Json;
using Spring.IO;
using Spring.Json;

namespace Spring.Social.Baidu.Api
{
	public class BaiduSpringJsonHttpMessageConverter : SpringJsonHttpMessageConverter
    {
        public BaiduSpringJsonHttpMessageConverter(JsonMapper jsonMapper) : base(jsonMapper)
        {
            SupportedMediaTypes.Add(MediaType.TEXT_HTML);
        }
    }
}
