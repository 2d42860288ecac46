/*
 * TIMEZONE is 0 and the default. The members run from 0 to 11 in declaration order.
 */
namespace bravelia.Diagnose.ODX
{
	public enum SysParmType
	{
		TIMEZONE,
		YEAR,
		MONTH,
		DAY,
		HOUR,
		MINUTE,
		SECOND,
		TESTERID,
		USERID,
		CENTURY,
		WEEK,
		TIMESTAMP
	}
}
