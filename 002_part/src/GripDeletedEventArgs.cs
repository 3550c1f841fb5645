/*
 * Carries one grip, together with the list of grips deleted with it, to event handlers.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using RMA.Rhino;

public class GripDeletedEventArgs : EventArgs
{
	private List<MRhinoGripObject> deletedGrips;

	private MRhinoGripObject grip;

	public MRhinoGripObject Grip => grip;

	/// <summary>
	/// Wraps the stored list on each read without copying it, so later changes to that list show
	/// through.
	/// </summary>
	public ReadOnlyCollection<MRhinoGripObject> _Deleted => new ReadOnlyCollection<MRhinoGripObject>(deletedGrips);

	public GripDeletedEventArgs(List<MRhinoGripObject> deleted, MRhinoGripObject grip)
	{
		deletedGrips = deleted;
		this.grip = grip;
	}
}
