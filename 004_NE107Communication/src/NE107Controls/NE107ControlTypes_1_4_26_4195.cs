/*
 * Declares two delegate types that take no arguments and return nothing.
 */
namespace NE107Controls
{
	public delegate void AlignGroupMapRowsEventHandler();
	public delegate void CategoryButtonsClickedEventHandler();
}
