using System;

namespace Misario.Licensing.Constraints
{
	/// <summary>
	/// Marks a constraint property as one of its values: it is shown by GetConstraintValues and
	/// written to and read from the licence XML.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	public class ConstraintValueAttribute : Attribute
	{
	}
}
