/*
 * Exposes the ordered parameter list that commands and responses build up.
 */
namespace ObleMex.Rfid.SimpleProtocol
{
    using System.Collections.Generic;

    using Parameters;

    public interface ISimpleParameters
    {
        IList<ISimpleParameter> Parameters { get; }
    }
}
