using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;

namespace ObleMex.Rfid.SimpleProtocol.Parameters
{
    /// <summary>
    /// Index getters throw when the index is out of range, and return null when the type does not
    /// match; name getters return null when no parameter has the name or it has another type.
    /// </summary>
    public static class SimpleParameterExtensions
    {
        /// <summary>
        /// Describes each parameter in the supplied parameters by appending the description to the StringBuilder
        /// </summary>
        /// <param name="description">Object that implements <see cref="StringBuilder"/> interface. This provides a fluid interface.</param>
        /// <param name="parameters">Objects that implement <see cref="IEnumerable{ISimpleParameter}"/></param>
        /// <returns>The description object with parameter descriptions appended</returns>
        public static StringBuilder Describe(this StringBuilder description, IEnumerable<ISimpleParameter> parameters)
        {
            foreach (var parameter in parameters)
            {
                // Appends each parameter's ToString with no separator.
                description.Append(parameter);
            }
            return description;
        }

        /// <summary>
        /// Gets the parameter by index, cast as a <see cref="SimpleParameterAscii"/>
        /// </summary>
        /// <param name="index">index of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterAscii Ascii(this ISimpleParameters list, int index)
        {
            return list.Parameters[index] as SimpleParameterAscii;
        }

        /// <summary>
        /// Gets the first parameter by name, cast as a <see cref="SimpleParameterAscii"/>
        /// </summary>
        /// <param name="name">parameter of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterAscii Ascii(this ISimpleParameters list, [CallerMemberName] string name = "")
        {
            // Without a name argument, CallerMemberName supplies the calling property's name, so a
            // property named like its parameter needs no string.
            return list.Parameters.Where(p => p.Name == name).FirstOrDefault() as SimpleParameterAscii;
        }

        /// <summary>
        /// Gets the parameter by index, cast as a <see cref="SimpleParameterBool"/>
        /// </summary>
        /// <param name="index">index of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterBool Bool(this ISimpleParameters list, int index)
        {
            // SimpleResponse reads IndexOfResult this way, so the Result flag must stay at index
            // 1.
            return list.Parameters[index] as SimpleParameterBool;
        }

        /// <summary>
        /// Gets the first parameter by name, cast as a <see cref="SimpleParameterBool"/>
        /// </summary>
        /// <param name="name">parameter of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterBool Bool(this ISimpleParameters list, [CallerMemberName] string name = "")
        {
            // Returns the first match only; with duplicate names the later ones cannot be reached
            // by name.
            return list.Parameters.Where(p => p.Name == name).FirstOrDefault() as SimpleParameterBool;
        }

        /// <summary>
        /// Gets the parameter by index, cast as a <see cref="SimpleParameterByte"/>
        /// </summary>
        /// <param name="index">index of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterByte Byte(this ISimpleParameters list, int index)
        {
            return list.Parameters[index] as SimpleParameterByte;
        }

        /// <summary>
        /// Gets the first parameter by name, cast as a <see cref="SimpleParameterByte"/>
        /// </summary>
        /// <param name="name">parameter of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterByte Byte(this ISimpleParameters list, [CallerMemberName] string name = "")
        {
            return list.Parameters.Where(p => p.Name == name).FirstOrDefault() as SimpleParameterByte;
        }

        /// <summary>
        /// Gets the parameter by index, cast as a <see cref="SimpleParameterByteArray"/>
        /// </summary>
        /// <param name="index">index of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterByteArray ByteArray(this ISimpleParameters list, int index)
        {
            return list.Parameters[index] as SimpleParameterByteArray;
        }

        /// <summary>
        /// Gets the first parameter by name, cast as a <see cref="SimpleParameterByteArray"/>
        /// </summary>
        /// <param name="name">parameter of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterByteArray ByteArray(this ISimpleParameters list, [CallerMemberName] string name = "")
        {
            return list.Parameters.Where(p => p.Name == name).FirstOrDefault() as SimpleParameterByteArray;
        }

        /// <summary>
        /// Gets the parameter by index, cast as a <see cref="SimpleParameterUInt16"/>
        /// </summary>
        /// <param name="index">index of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterUInt16 UInt16(this ISimpleParameters list, int index)
        {
            return list.Parameters[index] as SimpleParameterUInt16;
        }

        /// <summary>
        /// Gets the first parameter by name, cast as a <see cref="SimpleParameterUInt16"/>
        /// </summary>
        /// <param name="name">parameter of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterUInt16 UInt16(this ISimpleParameters list, [CallerMemberName] string name = "")
        {
            return list.Parameters.Where(p => p.Name == name).FirstOrDefault() as SimpleParameterUInt16;
        }

        /// <summary>
        /// Gets the parameter by index, cast as a <see cref="SimpleParameterUInt32"/>
        /// </summary>
        /// <param name="index">index of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterUInt32 UInt32(this ISimpleParameters list, int index)
        {
            return list.Parameters[index] as SimpleParameterUInt32;
        }

        /// <summary>
        /// Gets the first parameter by name, cast as a <see cref="SimpleParameterUInt32"/>
        /// </summary>
        /// <param name="name">parameter of the parameter</param>
        /// <returns>The parameter, or null if not found</returns>
        /// <remarks>Convenience method of the <see cref="ISimpleParameters"/> interface that allows a simpler hierarchy</remarks>
        public static SimpleParameterUInt32 UInt32(this ISimpleParameters list, [CallerMemberName] string name = "")
        {
            return list.Parameters.Where(p => p.Name == name).FirstOrDefault() as SimpleParameterUInt32;
        }
    }
}
