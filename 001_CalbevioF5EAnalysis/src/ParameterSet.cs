using System;
using System.Collections;

namespace Calbevio.F5E_Analysis
{
	///<summary>
	///	Group of related Parameters
	///</summary>
	public class ParameterSet: IEnumerable
	{
		private ArrayList paramSet;
		private string paramSetName;
		private Object tag;

		///<summary>
		///	Creates an empty parameter set
		///</summary>
		public ParameterSet()
		{	SetDefaults("");
		}

		public ParameterSet(string ParamSetName)
		{	SetDefaults(ParamSetName);
		}

		private void SetDefaults(string ParamSetName)
		{	paramSet = new ArrayList();
			paramSetName = ParamSetName;
			tag = null;
		}

		///<summary>
		///		Name of this ParameterSet
		///</summary>
		public string ParamSetName
		{	get { return (paramSetName);}
			set { paramSetName = value;}
		}

		///<summary>
		///		Number of parameters in this ParameterSet
		///</summary>
		public UInt16 NumberOfParameters
		{	get { return (UInt16)paramSet.Count;}
		}

		public UInt16 NumberOfSpreadParameters
		{	get
			{	UInt16 Cnt = 0;

				// The count goes up in UInt16 with no overflow check.
				foreach (Parameter P in paramSet)
				{	if (P.Spreadsheet)
						Cnt++;
				}
				return (Cnt);
			}
		}

		public object Tag
		{	get { return (tag);}
			set { tag = value;}
		}

		///<summary>
		///	Return parameter located at the Index location in ParameterSet
		///</summary>
		public Parameter this[int Index]
		{	get { if (Index >= 0 && Index < paramSet.Count)
						return ( (Parameter) paramSet[Index]);
					// An index out of range gives a new default Parameter and never throws.
					// Changes made to it are not kept in the set.
					return (new Parameter());
				}
		}

		public void SetParameterDisplayed(string LongName, bool Displayed)
		{	for (int i=0; i< paramSet.Count; i++)
			{	if ( ((Parameter) paramSet[i]).LongName == LongName)
				{	((Parameter) paramSet[i]).Displayed = Displayed;
					// Only the first parameter with a matching name is changed. An unknown name
					// changes nothing.
					break;
				}
			}
		}

		public void SetShortParameterDisplayed(string ShortName, bool Displayed)
		{	for (int i=0; i< paramSet.Count; i++)
			{	if ( ((Parameter) paramSet[i]).ShortName == ShortName)
				{	((Parameter) paramSet[i]).Displayed = Displayed;
					break;
				}
			}
		}

		///<summary>
		///	Returns true if Parameter exists in ParameterSet
		///</summary>
		private bool ParameterExists(Parameter Param)
		{	bool BExists;

			BExists = false;

			// Identity is judged by ParamIdent only, so two parameters with different names but
			// the same ident count as duplicates.
			for (int i=0; i< paramSet.Count; i++)
			{	if ( ((Parameter) paramSet[i]).ParamIdent == Param.ParamIdent)
				{	BExists = true;
					break;
				}
			}

			return (BExists);
		}

		///<summary>
		///	Returns true if Parameter exists in ParameterSet using Short name
		///</summary>
		public bool ParameterExists(string ShortName)
		{	bool BExists;

			BExists = false;

			for (int i=0; i< paramSet.Count; i++)
			{	if ( ((Parameter) paramSet[i]).ShortName == ShortName)
				{	BExists = true;
					break;
				}
			}

			return (BExists);
		}
		

		///<summary>
		///	Clears ParameterSet to get rid of unused paramters
		///</summary>
		public void Clear()
		{	paramSet.Clear();
		}

		///<summary>
		///Add Parameter to ParameterSet.  You need to Sort Parameters to get in proper order after adding new ones.
		///</summary>
		public void AddParameter(Parameter Param)
		{	if (!ParameterExists(Param))
			{	paramSet.Add(Param);
			}
			else
				throw new ArgumentException("A Parameter with that identity already exists in Parameter Set", Param.ParamIdent.ToString());
		}

		///<summary>
		/// Insert parameter in parameterset at location
		///</summary>
		public void InsertParameterAt(int Location, Parameter Param)
		{	paramSet.Insert(Location, Param);

			//Resequence ParamIdent'S
			for (UInt16 i =0; i < paramSet.Count; i++)
			{	Parameter P = (Parameter) paramSet[i];
				// Each ident is set to its position in the list, so idents always run 0..Count-1
				// after an insert, whatever values the parameters carried in.
				P.ParamIdent = i;
				// Storing P back keeps the list in step with the new ident if Parameter is a value
				// type. If it is a class, the store is harmless.
				paramSet[i] = P;
			}
		}

		///<summary>
		/// Remove parameter in parameterset at location
		///</summary>
		public void RemoveParameterAt(int Location)
		{	//Resequence ParamIdent'S
			// Later items are renumbered before the removal, while they still sit at i. Example:
			// removing at 1 from idents 0,1,2,3 gives 0,2,3 renamed to 0,1,2.
			for (int i  = Location + 1; i < paramSet.Count; i++)
			{	Parameter P = (Parameter) paramSet[i];
				// The cast back to UInt16 is needed because the subtraction is done as int.
				P.ParamIdent = (UInt16) (P.ParamIdent - 1);
				paramSet[i] = P;
			}

			paramSet.RemoveAt(Location);
		}

		///<summary>
		///		Returns enumerator for this collection
		///</summary>
		public IEnumerator GetEnumerator()
		{	return new ParameterSetEnumerator(this);
		}

	} //End Class

}
