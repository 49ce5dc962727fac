// Stands in for ADO's Fields collection: fields by name (added on first use); Update keeps the values set so far.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace ADODB
{
    public class FieldsClass : Fields
    {
        private readonly Dictionary<string, FieldClass> fields = new Dictionary<string, FieldClass>();

        public Field this[object Index]
        {
            get
            {
                string name = Convert.ToString(Index, CultureInfo.InvariantCulture);
                FieldClass field;
                if (!fields.TryGetValue(name, out field))
                {
                    field = new FieldClass();
                    fields[name] = field;
                }
                return field;
            }
        }

        public void Update()
        {
            foreach (FieldClass field in fields.Values)
            {
                field.UnderlyingValue = field.Value;
            }
        }
    }
}
