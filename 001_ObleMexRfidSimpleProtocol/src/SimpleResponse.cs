using System.Collections.Generic;
using System.Text;
using ObleMex.Rfid.SimpleProtocol.Builders;
using ObleMex.Rfid.SimpleProtocol.Parameters;

namespace ObleMex.Rfid.SimpleProtocol
{
    /// <summary>
    /// Simple Response base class
    /// </summary>
    /// <remarks>
    /// This constructs the basic simple result parameters, based on the <see cref="ISimpleParameters"/> interface.
    /// The default constructor creates the error parameter. Error parameters are <see cref="SimpleError"/>
    /// </remarks>
    public class SimpleResponse : ISimpleResponse, ISimpleParameters
    {
        /// <summary>
        /// The index of the ErrorCode parameter
        /// </summary>
        /// <remarks>Interpret as <see cref="SimpleError"/></remarks>
        public const int IndexOfErrorCode = 0;

        public SimpleResponse()
        {
            Parameters = new List<ISimpleParameter>();
            Parameters.Byte("ErrorCode");
        }

        /// <summary>
        /// Gets or sets the response ErrorCode as a SimpleError enum
        /// </summary>
        /// <seealso cref="IndexOfErrorCode"/>
        public SimpleError ErrorCode
        {
            get { return (SimpleError)this.Byte(IndexOfErrorCode).Value; }
            protected set { this.Byte(IndexOfErrorCode).Value = (byte)value; }
        }

        private string fullResponse;

        /// <summary>
        /// Gets or sets the complete command line response, also causing parsing by the response
        /// </summary>
        public string FullResponse
        {
            get { return fullResponse; }
            set
            {
                // Every assignment reparses, including null, which marks the response as not
                // received.
                fullResponse = value;
                Parse(fullResponse);
            }
        }

        /// <summary>
        /// Gets if the command completed without error (and with a result = true if SimpleResponseResult)
        /// </summary>
        public virtual bool IsSuccessful
        {
            get { return ErrorCode == SimpleError.None; }
        }

        /// <summary>
        /// Collection of parameters provided during the construction of a Simple Command
        /// This provides access to the Simple Parameters used for command construction and response parsing
        /// based on the relevant Simple Command Specification
        /// </summary>
        public IList<ISimpleParameter> Parameters { get; private set; }

        /// <summary>
        /// Parse the simple response from the Response Line, populating the <see cref="Parameters"/> list
        /// </summary>
        /// <param name="fullResponse">The simple response to parse</param>
        /// <returns>false if there were parameters that could not be parsed, otherwise true</returns>
        protected virtual bool Parse(string fullResponse)
        {
            // A null line sets NotReceived and also clears any Result flag, so IsSuccessful is
            // false.
            if (fullResponse == null)
            {
                ErrorCode = SimpleError.NotReceived;
                if (IsSimpleResponseResult) { this.Bool(SimpleResponseResult.IndexOfResult).Value = false; }

                return true;
            }

            // Skips a leading ">" or "<" so the parameters are read from the first hex digit.
            var index = fullResponse.StartsWith(">") || fullResponse.StartsWith("<") ? 1 : 0;
            foreach (var parameter in Parameters)
            {
                // Parameters are read in list order, and each call moves index past the digits it
                // used.
                if (!parameter.TryParseHexFrom(fullResponse, ref index))
                {
                    // use error if current state is not already an error
                    // note parameters may have defaults for current state
                    if (ErrorCode == SimpleError.None && (!IsSimpleResponseResult || (IsSimpleResponseResult && this.Bool(SimpleResponseResult.IndexOfResult).Value)))
                    {
                        // can't parse the response
                        ErrorCode = SimpleError.ReceivedIncomplete;
                    }

                    // there are more parameters that we could not parse
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Detects a Result flag by name at index 1, including a list with only ErrorCode and
        /// Result.
        /// </summary>
        private bool IsSimpleResponseResult
        {
            get
            {
                return Parameters.Count > SimpleResponseResult.IndexOfResult && Parameters[SimpleResponseResult.IndexOfResult].Name == "Result";
            }
        }

        public override string ToString()
        {
            return new StringBuilder().Append(GetType().Name).Append(" ").Describe(Parameters).ToString();
        }
    }
}
