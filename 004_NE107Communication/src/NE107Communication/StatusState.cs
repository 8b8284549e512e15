/*
 * Names four states a status can be in: offline, reading, updated, failed.
 */
namespace NE107Communication
{
	public enum StatusState
	{
		OFFLINE,
		READING,
		UPDATED,
		FAILED
	}
}
