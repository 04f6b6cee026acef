using System.IO;

namespace Ralbezo.DeviceUtility
{
    /// <summary>Told when an access token runs out, to get a new one.</summary>
    public interface IRefreshTokenHandler
    {
    }

    /// <summary>
    /// A token pair kept in a small text file: "value=..." and "secret=..." lines
    /// (an access and a refresh token, or a client id and secret).
    /// </summary>
    public class AuthorizeTokenFile
    {
        private const string c_value = "value=";
        private const string c_secret = "secret=";

        public AuthorizeTokenFile(string path)
        {
            fileName = path;
            if (!System.IO.File.Exists(path))
                return;
            foreach (string line in System.IO.File.ReadAllLines(path))
            {
                if (line.StartsWith(c_value))
                    TokenValue = line.Substring(c_value.Length);
                else if (line.StartsWith(c_secret))
                    TokenSecret = line.Substring(c_secret.Length);
            }
        }

        public string fileName { get; private set; }

        public string TokenValue { get; set; }

        public string TokenSecret { get; set; }

        public bool HasToken
        {
            get { return !string.IsNullOrEmpty(TokenValue) && !string.IsNullOrEmpty(TokenSecret); }
        }

        public void WriteTokenFile()
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(fileName));
            Directory.CreateDirectory(dir);
            System.IO.File.WriteAllLines(fileName, new[] { c_value + TokenValue, c_secret + TokenSecret });
        }

        /// <summary>Removes the file and forgets its values.</summary>
        public void Delete()
        {
            if (System.IO.File.Exists(fileName))
                System.IO.File.Delete(fileName);
            TokenValue = null;
            TokenSecret = null;
        }
    }
}
