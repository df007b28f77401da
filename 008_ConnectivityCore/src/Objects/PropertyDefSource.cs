namespace Connectivity.Core.Objects
{
    /// <summary>
    /// source for property definitions.
    /// </summary>
    public enum PropertyDefSource : long
    {
        /// <summary>
        /// The support metadata over which valina has control.
        /// </summary>
        System = 1,

        /// <summary>
        /// See PropServiceDataMapping from Filemetadata.DataMapping
        /// </summary>
        Derived = 2,

        /// <summary>
        /// Custom and Group continue the explicit sequence as 3 and 4 in the long-typed enum.
        /// </summary>
        Custom = 3,

        Group = 4,
        Original = Derived,
        FileData = Derived,
        DisplayData = Derived,
        UserDefined = Custom,
    }
}
