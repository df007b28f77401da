using System.Collections;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// Defines an object that can be validated.
    /// </summary>
    public interface IValidate
    {
        /// <summary>
        /// Implementers will provide the logic here to validate how
        /// and by what criteria that an object should be validated.
        /// </summary>
        /// <param name="errors"></param>
        void Validate(ArrayList errors);
    }
}
