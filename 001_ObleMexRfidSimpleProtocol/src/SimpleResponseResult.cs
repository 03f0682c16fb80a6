using ObleMex.Rfid.SimpleProtocol.Builders;
using ObleMex.Rfid.SimpleProtocol.Parameters;

namespace ObleMex.Rfid.SimpleProtocol
{
    /// <summary>
    /// Simple Command Response that has a result parameter
    /// </summary>
    public class SimpleResponseResult : SimpleResponse
    {
        /// <summary>
        /// The index of the Result parameter
        /// </summary>
        /// <remarks>The value can be read via the <see cref="Result"/> property or by getting the ParameterBase value via Parameters</remarks>
        public const int IndexOfResult = 1;

        /// <summary>
        /// Create a new SimpleResult response
        /// </summary>
        /// <remarks>Creates the ErrorCode and Result parameters, and initializes Result to false</remarks>
        public SimpleResponseResult()
        {
            // Must be added straight after ErrorCode so it sits at IndexOfResult = 1.
            Parameters.Bool("Result", false);
        }

        /// <summary>
        /// Gets if the command completed without error, and with a result of true
        /// </summary>
        public override bool IsSuccessful
        {
            // Both must hold: ErrorCode None and Result true.
            get { return base.IsSuccessful && Result; }
        }

        /// <summary>
        /// Command result, true is successful
        /// </summary>
        public bool Result
        {
            get { return this.Bool("Result").Value; }
            set { this.Bool("Result").Value = value; }
        }
    }
}
