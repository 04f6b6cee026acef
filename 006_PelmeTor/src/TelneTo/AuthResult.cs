using System;

namespace TelneTo
{
    /// <summary>   An authentication result. </summary>
    public class AuthResult
    {
        /// <summary>   Constructor. </summary>
        /// <param name="resultUri">    URI of the result. </param>
        public AuthResult(Uri resultUri)
        {
            string[] paramList = resultUri.Query.TrimStart('?').Split('&');
            foreach (var str in paramList)
            {
                string[] kv = str.Split('=');
                switch (kv[0])
                {
                    case "code":
                        AuthorizeCode = kv[1];
                        break;
                    case "error":
                        ErrorCode = kv[1];
                        break;
                    case "error_description":
                        ErrorDescription = Uri.UnescapeDataString(kv[1]);
                        break;
                }
            }
        }

        /// <summary>   Gets the authorize code. </summary>
        /// <value> The authorize code. </value>
        public string AuthorizeCode { get; private set; }
        
        /// <summary>   Gets the error code. </summary>
        /// <value> The error code. </value>
        public string ErrorCode { get; private set; }
        
        /// <summary>   Gets the error description. </summary>
        /// <value> Information describing the error. </value>
        public string ErrorDescription { get; private set; }
    }

}
