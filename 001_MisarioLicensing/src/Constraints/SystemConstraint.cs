/*
 * Abstract base whose subclasses return candidate values for matching through GetAvailable.
 */
namespace Misario.Licensing.Constraints
{
	public abstract class SystemConstraint : Constraint
	{
		protected SystemConstraint()
		{
		}

		public abstract string[] GetAvailable();
	}
}
