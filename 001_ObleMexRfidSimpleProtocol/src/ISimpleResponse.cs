/*
 * Adds the reply's error code and a success flag to the parameter list.
 */
namespace ObleMex.Rfid.SimpleProtocol
{
    using Parameters;

    public interface ISimpleResponse : ISimpleParameters
    {
        SimpleError ErrorCode { get; }

        bool IsSuccessful { get; }
    }
}
