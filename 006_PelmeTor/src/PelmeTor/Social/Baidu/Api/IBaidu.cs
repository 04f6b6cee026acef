using Spring.Social.Baidu.Api;

namespace PelmeTor.Social.Baidu.Api
{
    public interface IBaidu : Spring.Social.IApiBinding
    {
        /// <summary>
        /// Gets the binding for operations on the cloud file system.
        /// </summary>
        IFiles FilesOperations{get;}

        IUserProfile UserProfile
        {
            get;
        }
    }
}
