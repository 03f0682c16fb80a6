using System.Collections.Generic;
using ObleMex.Rfid.SimpleProtocol.Parameters;

namespace ObleMex.Rfid.SimpleProtocol.Builders
{
    // fluent builder class to simplify the construction of commands and responses
    public static class ParameterBuilderExtensions
    {
        /// <summary>
        /// Add a SimpleParameterAscii with specified name and initial value
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <param name="value">Initial string value</param>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> Ascii(this IList<ISimpleParameter> list, string name, string value = null)
        {
            list.Add(new SimpleParameterAscii(name) { Value = value });
            return list;
        }
        /// <summary>
        /// Add a SimpleParameterByte with specified name and initial value
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <param name="value">Initial byte value</param>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> Byte(this IList<ISimpleParameter> list, string name, byte value = 0)
        {
            list.Add(new SimpleParameterByte(name) { Value = value });
            return list;
        }
        /// <summary>
        /// Add a SimpleParameterBool with specified name and initial value
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <param name="value">Initial value</param>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> Bool(this IList<ISimpleParameter> list, string name, bool value = false)
        {
            list.Add(new SimpleParameterBool(name) { Value = value });
            return list;
        }
        /// <summary>
        /// Add a SimpleParameterByteArray of Fixed length with specified name and length
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <param name="size">The size of the Byte Array</param>
        /// <remarks>
        /// The Fixed length Byte Array parameter does not contain the length byte as part of the command parameter
        /// </remarks>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> ByteArrayFixed(this IList<ISimpleParameter> list, string name, int size)
        {
            // Only the lower bound is checked here; the constructor rejects sizes over 255.
            if (size < 1) { throw new System.ArgumentException("size must be 1 to 255 bytes", "size"); }

            list.Add(new SimpleParameterByteArray(name, size));
            return list;
        }

        /// <summary>
        /// Add a SimpleParameterByteArray of Variable length with specified name
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <remarks>
        /// The Variable length Byte Array with a single length byte contains the length byte
        /// </remarks>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> ByteArrayVariable(this IList<ISimpleParameter> list, string name)
        {
            // A size of -1 means one length byte comes before the data.
            list.Add(new SimpleParameterByteArray(name, -1));
            return list;
        }

        /// <summary>
        /// Add a SimpleParameterByteArray of large Variable length with specified name
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <remarks>
        /// The Variable length Byte Array with a double length bytes LSB first contains the length bytes
        /// </remarks>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> ByteArrayLargeVariable(this IList<ISimpleParameter> list, string name)
        {
            // A size of -2 means two length bytes, least significant byte first, come before the
            // data.
            list.Add(new SimpleParameterByteArray(name, -2));
            return list;
        }
        /// <summary>
        /// Add a SimpleParameterUInt16 with specified name and initial value
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <param name="value">Initial value</param>
        /// <param name="msbFirst">true if the UInt16 parameter is in MSB first format</param>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> UInt16(this IList<ISimpleParameter> list, string name, ushort value = 0, bool msbFirst = false)
        {
            // Defaults to LSB first; pass msbFirst for big-endian fields such as the command code.
            list.Add(new SimpleParameterUInt16(name, msbFirst) { Value = value });
            return list;
        }
        /// <summary>
        /// Add a SimpleParameterUInt32 with specified name and initial value
        /// </summary>
        /// <param name="name">Name of parameter</param>
        /// <param name="value">Default value. Initialized to zero.</param>
        /// <returns>The list, to allow chained adds</returns>
        public static IList<ISimpleParameter> UInt32(this IList<ISimpleParameter> list, string name, uint value = 0)
        {
            // Always LSB first on the wire.
            list.Add(new SimpleParameterUInt32(name) { Value = value });
            return list;
        }
    }
}
