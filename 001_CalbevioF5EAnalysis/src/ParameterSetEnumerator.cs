/*
 * Walks a ParameterSet by position and reads each parameter through its indexer. Reset places the
 * index before the first item, and MoveNext advances it until NumberOfParameters is reached.
 */
using System.Collections;

namespace Calbevio.F5E_Analysis {
    /// <summary>
    /// Provides read-only enumeration of the parameters in a parameter set.
    /// </summary>
    public class ParameterSetEnumerator : IEnumerator {
        private ParameterSet paramSet;
        private int index;

        internal ParameterSetEnumerator(ParameterSet ParamSet) {
            paramSet = ParamSet;
            Reset();
        }

        public object Current {
            get { return paramSet[index]; }
        }
        public bool MoveNext() {
            // For a set of 2, successive calls move index to 0 and 1 (true), then 2 (false); index
            // still grows on later calls.
            if ((index = index+1) >= paramSet.NumberOfParameters) { return false; }
            return true;
        }
        public void Reset() { index = -1; }
    }
}
