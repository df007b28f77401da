/*
 * Names the kinds of file classification; None is zero, so it is the default when no value is set.
 */
namespace Connectivity.Web.Services.Objects
{
    public enum FileClassification
    {
        None = 0,
        DesignVisualization = 1,
        DesignDocument = 2,
        ConfigurationMember = 3,
        ConfigurationFactory = 4,
        ElectricalProject = 5
    }
}
