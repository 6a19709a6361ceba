using System;
using System.Collections;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// The value sources of a build-out environment: one ValueParameter per ecv_BuildOutValueType,
    /// each taking its value from the wizard or from a field of the land use layer.
    /// </summary>
    public class ValueParameterCollection : CollectionBase
    {
        public ValueParameter this[int index] { get { return (ValueParameter)List[index]; } }

        public int Add(ValueParameter val) { return List.Add(val); }

        // one parameter per value type, all from the wizard
        public void InitializeAll()
        {
            Clear();
            foreach (ecv_BuildOutValueType eType in Enum.GetValues(typeof(ecv_BuildOutValueType)))
                Add(new ValueParameter(eType));
        }

        public int FromLULayerCount()
        {
            int iCount = 0;
            foreach (ValueParameter val in List)
                if (val.GetFromLULayer) iCount++;
            return iCount;
        }

        // keyed by value type; the source name is the land use field
        public void Save(IDictionary settings, bool bFromLULayerOnly)
        {
            foreach (ValueParameter val in List)
                if (val.GetFromLULayer || !bFromLULayerOnly)
                    settings[val.ValueType.ToString()] = val.SourceName;
        }

        public void Load(IDictionary settings)
        {
            foreach (DictionaryEntry dic in settings)
            {
                ecv_BuildOutValueType eType = (ecv_BuildOutValueType)Enum.Parse(typeof(ecv_BuildOutValueType), Convert.ToString(dic.Key));
                ValueParameter val = null;
                foreach (ValueParameter v in List)
                    if (v.ValueType == eType) val = v;
                if (val == null)
                    Add(val = new ValueParameter(eType));
                val.SourceName = Convert.ToString(dic.Value);
            }
        }
    }
}
