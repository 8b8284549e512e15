/*
 * Numbers four entry kinds, from Unknown at zero to Event at three.
 */
namespace NE107Info
{
	public enum EntryType
	{
		Unknown	  = 0,
		Category  = 1,
		Group	  = 2,
		Event	  = 3
	}
}
