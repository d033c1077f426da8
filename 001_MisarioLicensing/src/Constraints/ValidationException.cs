/*
 * Exception pairing a message with the Constraint it concerns; that constraint is fixed at
 * construction and read-only afterward.
 */
using System;

namespace Misario.Licensing.Constraints
{
	public class ValidationException : ApplicationException
	{
		private Constraint _Constraint;

		public Constraint Constraint
		{
			get
			{
				return this._Constraint;
			}
		}

		public ValidationException(string message, Constraint constraint) : base(message)
		{
			this._Constraint = constraint;
		}
	}
}
