namespace Spring.Social.Baidu.Api
{
	/// <summary>
	/// Specifies whether to overwrite an existing file at the target.
	/// </summary>
	public enum OverwriteOption
	{
		/// <summary>
		/// Tells the upload to overwrite any existing files at the target.
		/// </summary>
		Overwrite,
		
		/// <summary>
		/// Tells the upload to rename the file as necessary to avoid a naming conflict with any existing files at the target.
		/// </summary>
		Rename,
	}
}
