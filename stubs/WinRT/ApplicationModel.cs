// Stand-in for WinRT's Windows.ApplicationModel / Windows.Storage package types (Windows.winmd is not to be had here).
namespace Windows.ApplicationModel
{
    /// <summary>
    /// Unlike WinRT's read-only package properties, these can be set and start empty.
    /// </summary>
    public struct PackageVersion
    {
        public ushort Major;
        public ushort Minor;
        public ushort Build;
        public ushort Revision;
    }

    public sealed class PackageId
    {
        public string Name { get; set; }
        public string FullName { get; set; }
        public PackageVersion Version { get; set; }
        public string Publisher { get; set; }
        public string PublisherId { get; set; }
    }

    public sealed class Package
    {
        public PackageId Id { get; set; } = new PackageId();
        public Windows.Storage.StorageFolder InstalledLocation { get; set; }
        public bool IsFramework { get; set; }
    }
}

namespace Windows.Storage
{
    public sealed class StorageFolder
    {
        public string Path { get; set; }
    }
}
