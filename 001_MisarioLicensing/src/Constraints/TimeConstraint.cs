/*
 * Restricts a license to a date window by comparing the local clock with StartDate and EndDate in
 * IsValid.
 */
using System;

namespace Misario.Licensing.Constraints
{
	public class TimeConstraint : Constraint
	{
		/// <summary>
		/// The MinValue and MaxValue defaults leave each bound open until it is set.
		/// </summary>
		private DateTime _StartDate = System.DateTime.MinValue;

		private DateTime _EndDate = System.DateTime.MaxValue;

		[ConstraintValue]
		public DateTime StartDate
		{
			get
			{
				return this._StartDate;
			}
			set
			{
				this._StartDate = value;
			}
		}

		[ConstraintValue]
		public DateTime EndDate
		{
			get
			{
				return this._EndDate;
			}
			set
			{
				this._EndDate = value;
			}
		}

		public override bool IsValid()
		{
			DateTime now = System.DateTime.Now;
			// Both bounds are inclusive, so a StartDate equal to now still passes.
			if (now >= this._StartDate && now <= this._EndDate)
			{
				return true;
			}
			return false;
		}
	}
}
