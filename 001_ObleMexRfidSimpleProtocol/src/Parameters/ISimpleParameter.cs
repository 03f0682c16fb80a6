namespace ObleMex.Rfid.SimpleProtocol.Parameters
{
    using System.Text;

    /// <summary>Common functionality for all simple parameters.</summary>
    public interface ISimpleParameter
    {
        /// <summary>The name used when inspecting a complex parameter value.</summary>
        string Name { get; }

        /// <summary>The type of the data reresented by this parameter.</summary>
        SimpleDataType DataType { get; }

        /// <summary>
        /// Appends this parameter's hex text to the outgoing line.
        /// </summary>
        void AppendHexTo(StringBuilder commandLine);

        /// <summary>
        /// Parses from index; on success index moves past the value, on failure it is left
        /// unchanged.
        /// </summary>
        bool TryParseHexFrom(string line, ref int index);
    }
}
