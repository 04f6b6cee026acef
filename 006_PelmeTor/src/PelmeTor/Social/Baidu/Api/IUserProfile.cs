/*
 * Declares one asynchronous call returning user information as a JSON object.
 */
using Spring.Json;
using System.Threading.Tasks;

namespace PelmeTor.Social.Baidu.Api
{
    public interface IUserProfile
    {
        Task<JsonObject> GetUserInfo();
    }
}
