// Stands in for the host's search-result data (Zaldaren.Media.Data): IMetadata, IFileMetadata,
// IWebMetadata with the members the previews read, and FileMetadata, the host's record of a file.
using System;
using System.Drawing;
using System.IO;
using Zaldaren.Media.Plugin;

namespace Zaldaren.Media.Data
{
    public interface IMetadata
    {
        string FullName { get; }
        /// <summary>The host's thumbnail; a preview may show it while or instead of loading.</summary>
        Image InitialImage { get; }
        PluginBase Plugin { get; }
        Size Dimensions { get; }
    }

    public interface IFileMetadata : IMetadata { }

    public interface IWebMetadata : IMetadata
    {
        Uri Uri { get; }
        Uri EmbedUri { get; }
        Size EmbedSize { get; }
    }

    /// <summary>A file found by a plug-in's search.</summary>
    public sealed class FileMetadata : IFileMetadata
    {
        public FileMetadata(string fullName, PluginBase plugin)
        {
            this.FullName = Path.GetFullPath(fullName);
            this.Plugin = plugin;
        }

        public string FullName { get; }
        public Image InitialImage { get; set; }
        public PluginBase Plugin { get; }
        public Size Dimensions { get; set; }
    }
}
