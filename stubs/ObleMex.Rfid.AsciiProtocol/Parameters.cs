// Stand-in for the reader maker's ASCII protocol SDK: the options of an ASCII command line.
using System.Collections.ObjectModel;
using System.Linq;

namespace ObleMex.Rfid.AsciiProtocol.Parameters
{
    public abstract class Parameter
    {
        protected Parameter(string key)
        {
            Key = key;
        }

        public string Key { get; private set; }

        public abstract bool IsSpecified { get; }

        public abstract string ValueText { get; }

        public abstract void Reset();

        protected static string OnOff(bool value)
        {
            return value ? "on" : "off";
        }
    }

    public class ParameterBool : Parameter
    {
        private bool? value;

        public ParameterBool(string key)
            : base(key)
        {
        }

        public bool Value
        {
            get { return value ?? false; }
            set { this.value = value; }
        }

        public override bool IsSpecified
        {
            get { return value.HasValue; }
        }

        public override string ValueText
        {
            get { return OnOff(Value); }
        }

        public override void Reset()
        {
            value = null;
        }
    }

    public class ParameterEnum<T> : Parameter
        where T : struct
    {
        public ParameterEnum(string key)
            : base(key)
        {
        }

        public T? Value { get; set; }

        public override bool IsSpecified
        {
            get { return Value.HasValue && !(Value.Value is TriState && (TriState)(object)Value.Value == TriState.NotSpecified); }
        }

        public override string ValueText
        {
            get
            {
                if (Value.Value is TriState)
                {
                    return OnOff((TriState)(object)Value.Value == TriState.Yes);
                }

                return Value.Value.ToString().ToLowerInvariant();
            }
        }

        public override void Reset()
        {
            Value = null;
        }
    }

    public class ParameterCollection : Collection<Parameter>
    {
        /// <summary>Puts every parameter back to "not given", so it is left off the line.</summary>
        public void Reset()
        {
            foreach (var parameter in this)
            {
                parameter.Reset();
            }
        }

        public ParameterBool Bool(string key)
        {
            return this.OfType<ParameterBool>().First(p => p.Key == key);
        }

        public ParameterEnum<T> Enum<T>(string key)
            where T : struct
        {
            return this.OfType<ParameterEnum<T>>().First(p => p.Key == key);
        }
    }
}
