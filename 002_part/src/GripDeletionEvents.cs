/*
 * Raises a process-wide event when grips are deleted from a Brep object. Subscribers attach to one
 * static delegate through synchronized add and remove accessors. NotifyGripsDeleted bundles the
 * grip list and the single grip into the event arguments and raises the event with the Brep object
 * as sender.
 */
using System;
using System.Collections.Generic;
using RMA.Rhino;

public class GripDeletionEvents
{
    private static EventHandler<GripDeletedEventArgs> deletedHandler;
    public static event EventHandler<GripDeletedEventArgs> _Deleted
    {
        // Synchronized on a static accessor locks the type, so a concurrent add and remove cannot
        // lose each other's change to the shared delegate.
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        add
        {
            deletedHandler = (EventHandler<GripDeletedEventArgs>)Delegate.Combine(deletedHandler, value);
        }
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        remove
        {
            deletedHandler = (EventHandler<GripDeletedEventArgs>)Delegate.Remove(deletedHandler, value);
        }
    }
    
    protected static void OnDeleted(object sender, GripDeletedEventArgs e)
    {
        // Reading the field into a local first means a remove that runs between the null check and
        // the call cannot leave a null delegate to invoke.
        EventHandler<GripDeletedEventArgs> handler = deletedHandler;
        if (handler != null)
        {
            handler(sender, e);
        }
    }
    
    internal static void NotifyGripsDeleted(MRhinoBrepObject brepObject, List<MRhinoGripObject> grips, MRhinoGripObject grip)
    {
        GripDeletedEventArgs args = new GripDeletedEventArgs(grips, grip);
        EventHandler<GripDeletedEventArgs> handler = deletedHandler;
        if (handler != null)
        {
            handler(brepObject, args);
        }
    }
}
