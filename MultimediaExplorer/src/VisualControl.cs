using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;

namespace MultimediaExplorer
{
/// <summary>
/// Description of VisualSample.
/// </summary>
[ToolboxItem(false)]
public class VisualControl : UserControl
{
	private System.ComponentModel.IContainer components = null;
	public FlexibleTreeView ftvProjectFolder;
	public FlexibleTreeView Tree {
		get { return ftvProjectFolder; }
	}

	protected ARMSoft.Controls.XPander.ContainerPanel panOptions;
	internal ARMSoft.Controls.XPander.ContainerPanel OptionsPanel {
		get { return panOptions; }
	}

	///<summary>
	///Provides description of a control.
	///</summary>
	public virtual string Description {
		get { return null; }
	}

	protected System.Windows.Forms.Panel panel1;

	/// <summary>
	/// Only subclasses can create the layout, and they fill it through InitializeData and
	/// CreateNode.
	/// </summary>
	protected VisualControl()
	{
		InitializeComponent();
	}

	/// <summary>
	/// Performs additional actions with managed and unmanaged resources.
	/// </summary>
	/// <param name="disposing"></param>
	protected override void Dispose(bool disposing)
	{
		// components is disposed only on the Dispose() path, not from the finalizer.
		if (disposing) {
			if ((components != null)) {
				components.Dispose();
			}
		}
		base.Dispose(disposing);
	}

	///<summary>
	///Initialize visible controls.
	///</summary>
	public void Initialize()
	{
		//Init the look of controls
		foreach (Control childControl in this.Controls) {
			// This recurses so that buttons at any depth of nested containers get the system
			// control colour.
			InitControlLook(childControl);
		}

		//Init nodes and other data
		InitializeData();
	}

	//Sets look for the specified control
	private void InitControlLook(Control pControl)
	{
		Button button = pControl as Button;
		if (button != null) {
			//Correct background color for buttons
			button.BackColor = SystemColors.Control;
		}

		foreach (Control childControl in pControl.Controls) {
			InitControlLook(childControl);
		}
	}

	/// <summary>
	/// Initialize nodes and other data (for overriding).
	/// </summary>
	protected virtual void InitializeData()
	{
	}

	#region Helper methods
	///<summary>
	/// Helper method that autocreates the node bound to a check box and attaches to the parent node.
	///</summary>
	///<param name="pText">The node text.</param>
	///<param name="pParent">The parent node.</param>
	protected NodeEx CreateCheckBoxNode(string pText, Node pParent, eCheckType pType)
	{
		return CreateCheckBoxNode(pText, pParent, null, pType, eCheckState.Unchecked);
	}

	///<summary>
	/// Helper method that autocreates the node bound to a check box and attaches to the parent node.
	///</summary>
	///<param name="pText">The node text.</param>
	///<param name="pParent">The parent node.</param>
	protected NodeEx CreateCheckBoxNode(string pText, Node pParent, eCheckType pType, eCheckState pCheckState)
	{
		return CreateCheckBoxNode(pText, pParent, null, pType, pCheckState);
	}

	///<summary>
	/// Helper method that autocreates the node bound to a check box and attaches to the parent node.
	///</summary>
	///<param name="pText">The node text.</param>
	///<param name="pParent">The parent node.</param>
	///<param name="pImage">The node image.</param>
	protected NodeEx CreateCheckBoxNode(string pText, Node pParent, Bitmap pImage, eCheckType pType, eCheckState pCheckState)
	{
		NodeEx node = CreateNode(pText, pParent, pImage);
		node.CheckType = pType;
		node.CheckState = pCheckState;

		return node;
	}

	/// <summary>
	/// Helper method that autocreates node.
	/// </summary>
	/// <param name="pText">The node text.</param>
	/// <param name="pParent">The parent node.</param>
	public NodeEx CreateNode(string pText, Node pParent)
	{
		return CreateNode(pText, pParent, null);
	}


	///<summary>
	///Helper method that autocreates node.
	///</summary>
	///<param name="pText">The node text.</param>
	///<param name="pParent">The parent node.</param>
	///<param name="pImage">The node image.</param>
	public NodeEx CreateNode(string pText, Node pParent, Bitmap pImage)
	{
		// Going through the virtual CreateNode lets every helper, the check box ones included,
		// produce the subclass's node type. With a null parent the node is returned unattached and
		// the caller must place it.
		NodeEx node = CreateNode();
		node.Text = pText;
		node.Image = pImage;

		//Attach to parent if parent exists
		if (pParent != null)
			node.AttachTo(pParent);

		return node;
	}

	///<summary>
	///Creates the node (for overriding).
	///</summary>
	public virtual NodeEx CreateNode()
	{
		return new NodeEx();
	}
	#endregion

	#region Runtime handlers
	///<summary>
	///Performed on sample is added at sample's list. Initialize nodes here.
	///</summary>
	internal virtual void SampleShown()
	{
	}

	///<summary>
	///Performed when sample's instance is cleared.
	///</summary>
	public virtual void OnSampleShutdown()
	{
	}
	#endregion

	#region Designer implementation and handlers
	/// <summary>
	/// panel1 is added before panOptions, so the Top-docked options panel is laid out first and the
	/// Fill panel takes what is left. Reversing the adds would put the tree under the options
	/// panel. panOptions starts hidden, so the tree fills the whole control until a subclass shows
	/// it.
	/// </summary>
	private void InitializeComponent()
	{
	this.ftvProjectFolder = new ARMSoft.FlexibleTreeView.FlexibleTreeView();
	this.panOptions = new ARMSoft.Controls.XPander.ContainerPanel();
	this.panel1 = new System.Windows.Forms.Panel();
	this.panel1.SuspendLayout();
	this.SuspendLayout();
	//
	//FlexibleTreeView1
	//
	this.ftvProjectFolder.Cursor = System.Windows.Forms.Cursors.Default;
	this.ftvProjectFolder.Dock = System.Windows.Forms.DockStyle.Fill;
	this.ftvProjectFolder.Location = new System.Drawing.Point(0, 0);
	this.ftvProjectFolder.Name = "ftvProjectFolder";
	this.ftvProjectFolder.Size = new System.Drawing.Size(348, 241);
	this.ftvProjectFolder.TabIndex = 0;
	this.ftvProjectFolder.Text = "FlexibleTreeView1";
	//
	//PanOptions
	//
	this.panOptions.AssociatedSplitter = null;
	this.panOptions.BackColor = System.Drawing.Color.Transparent;
	this.panOptions.CaptionFont = new System.Drawing.Font("Trebuchet MS", 12.5F, System.Drawing.FontStyle.Bold);
	this.panOptions.CaptionHeight = 27;
	this.panOptions.ColorScheme = ARMSoft.Controls.XPander.ColorScheme.Custom;
	this.panOptions.CustomColors.BorderColor = System.Drawing.Color.FromArgb(39, 65, 118);
	this.panOptions.CustomColors.CaptionCloseIcon = System.Drawing.SystemColors.ControlText;
	this.panOptions.CustomColors.CaptionExpandIcon = System.Drawing.SystemColors.ControlText;
	this.panOptions.CustomColors.CaptionGradientBegin = System.Drawing.Color.FromArgb(227, 239, 255);
	this.panOptions.CustomColors.CaptionGradientEnd = System.Drawing.Color.FromArgb(123, 164, 224);
	this.panOptions.CustomColors.CaptionGradientMiddle = System.Drawing.Color.FromArgb(203, 225, 252);
	this.panOptions.CustomColors.CaptionSelectedGradientBegin = System.Drawing.Color.FromArgb(255, 255, 222);
	this.panOptions.CustomColors.CaptionSelectedGradientEnd = System.Drawing.Color.FromArgb(255, 203, 136);
	this.panOptions.CustomColors.CaptionText = System.Drawing.SystemColors.ControlText;
	this.panOptions.CustomColors.CollapsedCaptionText = System.Drawing.SystemColors.ControlText;
	this.panOptions.CustomColors.ContentGradientBegin = System.Drawing.Color.FromArgb(158, 190, 245);
	this.panOptions.CustomColors.ContentGradientEnd = System.Drawing.Color.FromArgb(196, 218, 250);
	this.panOptions.CustomColors.InnerBorderColor = System.Drawing.Color.FromArgb(255, 255, 255);
	this.panOptions.Dock = System.Windows.Forms.DockStyle.Top;
	this.panOptions.ForeColor = System.Drawing.SystemColors.ControlText;
	this.panOptions.Image = null;
	this.panOptions.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
	this.panOptions.Location = new System.Drawing.Point(0, 0);
	this.panOptions.MinimumSize = new System.Drawing.Size(27, 27);
	this.panOptions.Name = "panOptions";
	this.panOptions.PanelStyle = ARMSoft.Controls.XPander.PanelStyle.Office2007;
	this.panOptions.ShowCaptionBar = false;
	this.panOptions.ShowTransparentBackground = false;
	this.panOptions.Size = new System.Drawing.Size(348, 81);
	this.panOptions.TabIndex = 5;
	this.panOptions.ToolTipTextCloseIcon = null;
	this.panOptions.ToolTipTextExpandIconPanelCollapsed = null;
	this.panOptions.ToolTipTextExpandIconPanelExpanded = null;
	this.panOptions.Visible = false;
	//
	//panel1
	//
	this.panel1.Controls.Add(this.ftvProjectFolder);
	this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
	this.panel1.Location = new System.Drawing.Point(0, 81);
	this.panel1.Name = "panel1";
	this.panel1.Size = new System.Drawing.Size(348, 241);
	this.panel1.TabIndex = 6;
	//
	//VisualSample
	//
	this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
	this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
	this.Controls.Add(this.panel1);
	this.Controls.Add(this.panOptions);
	this.Name = "VisualSample";
	this.Size = new System.Drawing.Size(348, 322);
	this.panel1.ResumeLayout(false);
	this.ResumeLayout(false);
	}
	#endregion
}
}
