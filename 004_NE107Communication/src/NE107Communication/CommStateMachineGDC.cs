/*
 * Uses the base read sequence unchanged, with native GDC mapping and status strings.
 */
namespace NE107Communication
{
    public class CommStateMachineGDC : CommStateMachine
    {

    }
}
