namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Where a panel goes: an edge (its value is the dock side), a tab beside its layout
	/// reference or, with no reference, its own floating frame. The demos name each member
	/// differently, so the names are aliases of one value.
	/// </summary>
	public enum DockFloat
	{
		DOCK_LEFT = DockFloatControl.IDW_DOCKBAR_LEFT,
		Left = DOCK_LEFT,
		Dock_Left = DOCK_LEFT,
		AllowAll = DOCK_LEFT,
		DOCK_TOP = DockFloatControl.IDW_DOCKBAR_TOP,
		Top = DOCK_TOP,
		DOCK_RIGHT = DockFloatControl.IDW_DOCKBAR_RIGHT,
		Right = DOCK_RIGHT,
		Dock_Right = DOCK_RIGHT,
		AllowDock = DOCK_RIGHT,
		DOCK_BOTTOM = DockFloatControl.IDW_DOCKBAR_BOTTOM,
		Bottom = DOCK_BOTTOM,
		Dock_Bottom = DOCK_BOTTOM,
		AllowFloat = DOCK_BOTTOM,
		DOCK_TAB = 4,
		Floating = DOCK_TAB,
		DockToNone = 5
	}

	/// <summary>
	/// Whether a panel's caption shows a pin: the pinned one, or none.
	/// </summary>
	public enum PinType
	{
		NONE = Window32AndCst.NOPIN,
		Hide = NONE,
		NoWork = NONE,
		Unpin = NONE,
		PinDisabled = NONE,
		PINDOWN = Window32AndCst.FIXEDPIN,
		Show = PINDOWN,
		CanWork = PINDOWN,
		Pin = PINDOWN
	}

	/// <summary>
	/// A panel hosts its content itself, or hands it to an MDI child form of the frame.
	/// </summary>
	public enum ControlType
	{
		InDockFloat = 0,
		DockFloat = InDockFloat,
		DockFloatControl = InDockFloat,
		MdiThis = 1,
		MDIDockFloatControl = MdiThis
	}

	/// <summary>
	/// The caption drawn over a docked panel: a title bar carrying the panel's text.
	/// </summary>
	public enum DragHandle
	{
		Skin = 0,
		ctlTextFromDFPanel = Skin
	}
}
