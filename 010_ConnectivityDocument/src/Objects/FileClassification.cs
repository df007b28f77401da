/*
 * Lists the classifications a file can carry; each value has a Description attribute with readable
 * text that can be retrieved through reflection.
 */
using System.ComponentModel;

namespace Connectivity.Document.Objects
{
    public enum FileClassification
    {
        [Description("None")]
        None = 0,

        [Description("Design Visualization Data")]
        DesignVisualization = 1,

        [Description("Design Document")]
        DesignDocument = 2,

        [Description("Configuration Member")]
        ConfigurationMember = 3,

        [Description("Configuration Factory")]
        ConfigurationFactory = 4,

        [Description("Electrical Project")]
        ElectricalProject = 5,
    }
}
