namespace Connectivity.Core.Objects
{
    /// <summary>
    /// defines constraints that are supported by Vault.  constraints add restrictions
    ///  to property values.
    /// </summary>
    public enum PropertyConstraintType
    {
        /// <summary>
        /// Mandates a shortest acceptable length for a string.  attempting to provide a value
        /// for a property with this constraint containing a value with a length less than the
        /// constraint value will result in a client side error.
        /// </summary>
        MinimumLength = 1,

        /// <summary>
        /// Mandates a longest acceptable length for the string.  attempting to provide a value
        /// for a property with this constraint containing a value with a length greater than the
        /// constraint value will result in a client side error.
        /// </summary>
        MaximumLength = 2,

        /// <summary>
        /// mandates that letters contained inside the string must match a specific case.  currently
        /// vault supports lower and upper - -> see FilingMetaData.Constraint.ConstraintCaseValue
        /// </summary>
        Case = 3,

        /// <summary>
        /// experimental - ignore. not implemented in API.
        /// </summary>
        Attachment = 4,

        /// <summary>
        /// experimental - ignore. not implemented in API.  
        /// </summary>
        DataSource = 5,

        /// <summary>
        /// Mandates a lowest acceptable value for the number property.  Attempting to provide a value
        /// for a property with this constraint containing a value less than the constraint value will
        /// result in a client side error.
        /// </summary>
        MinimumValue = 6,

        /// <summary>
        /// Mandates a highest acceptable value for the number property.  Attempting to provide a value
        /// for a property with this constraint containing a value higher  than the constraint value will
        /// result in a client side error
        /// </summary>
        MaximumValue = 7,

        /// <summary>
        /// Mandates a lowest acceptable date for the date/time property.  Attempting to provide a value
        /// for a property with this constraint containing a value with a date that is less than the
        /// constraint value will result in a client side error.
        /// </summary>
        MinimumDate = 8,

        /// <summary>
        /// Mandates a highest acceptable date for the date/time property. Attempting to provide a value
        /// for a property with this constraint containing a value with a date that is higher than the
        /// constraint value will result in a client side error.
        /// </summary>
        MaximumDate = 9,
    }
}
