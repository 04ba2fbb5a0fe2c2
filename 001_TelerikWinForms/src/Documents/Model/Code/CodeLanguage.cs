/*
 * Identifies a code language by its name alone: equality and hash code both use Name, which is
 * fixed at construction, so separate instances with the same name act as one dictionary key. The
 * constructor rejects a null name.
 */
using System;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Code
{
	public class CodeLanguage : IEquatable<CodeLanguage>
	{
		public string Name
		{
			get;
			private set;
		}

		public CodeLanguage(string name)
		{
			Guard.ThrowExceptionIfNull(name, "name");
			Name = name;
		}

		public override int GetHashCode()
		{
			return this.Name.GetHashCode();
		}

		public override bool Equals(object obj)
		{
			CodeLanguage other = obj as CodeLanguage;
			return this.Equals(other);
		}

		#region IEquatable
		public bool Equals(CodeLanguage other)
		{
			if(other == null)
			{
				return false;
			}
			return this.Name == other.Name;
		}
		#endregion
	}
}
