using System;
using System.Xml.Schema;

using Connectivity.Core.Objects;

namespace Connectivity.Core.Objects
{
    /// <summary>
    /// Interface to be implemented by resource repository instances.
    /// </summary>
    public interface IResourceCtx
    {
        /// <summary>
        ///   The name of the server that provisions the resource.
        /// </summary>
        string Server { get; }

        /// <summary>
        /// The (root) path under which resource paths are accessible.
        /// </summary>
        string RootPath { get; }

        /// <summary>
        /// Exposes a Guid alongside Server and RootPath.
        /// </summary>
        Guid Guid { get; }
    }
}
