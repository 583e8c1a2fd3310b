namespace BrireRenCustomAction
{
	using System;
	using System.ComponentModel;
	using System.Configuration.Install;
	using System.Collections;
	using System.IO;
	using System.Text;

	/// <summary>
	/// Installer class.
	/// </summary>
	[RunInstaller(true)] 
	public class HelpEditorInstaller : Installer
	{
		/// <summary>
		/// The automation extensibility namespace.
		/// </summary>
		private const string ExtNameSpace = "http://schemas.microsoft.com/AutomationExtensibility";
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Initializes a new instance of the HelpEditorInstaller class.
		/// </summary>
		public HelpEditorInstaller()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Installs the add-in.
		/// </summary>
		/// <param name="savedState">The saved state.</param>
		public override void Install(IDictionary savedState)
		{
			
			// The framework's install runs first. The same savedState dictionary is later handed
			// to Rollback and Uninstall, which is how they find the location file.
			base.Install(savedState);
						
			string fileName = "jsopenframe.txt";

			// This is the roaming AppData folder of the account running the installer.
			string configPath = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData),
				"BrireRen");
			
			string addInAssemblyPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

			string locationFile = Path.Combine(configPath, "HelpEditorLocation.txt");

			try
			{
				//create the config folder if it doesnt exist
				DirectoryInfo configDI = new DirectoryInfo(configPath);
				if (!configDI.Exists)
				{
					configDI.Create();
				}

				//copy the js custom code
				string jsopenframeSource = Path.Combine(addInAssemblyPath, fileName);
				string jsopenframe = Path.Combine(configPath, fileName);
				// An existing copy is never overwritten, so edits to the snippet survive a
				// reinstall.
				if (File.Exists(jsopenframeSource) && !File.Exists(jsopenframe))
				{
					File.Copy(jsopenframeSource, jsopenframe, false);
				}			

				//save the location of HelpEditor to the files
				using (StreamWriter writer = new StreamWriter(locationFile, false, Encoding.Default))
				{					
					// The file holds just the editor path with no trailing newline, in the system
					// ANSI code page. Readers must use the same encoding.
					writer.Write(Path.Combine(addInAssemblyPath, "HelpEditor.exe"));
					writer.Flush();
					writer.Close();
				}			

				//save the file locations for uninstall
				savedState.Add("HelpEditorLocationFile", locationFile);
			}
			catch (Exception)
			{
				//return if anything fails. We don't care about improving functionality
			}	
		}

		/// <summary>
		/// Rollback install.
		/// </summary>
		/// <param name="savedState">The saved state.</param>
		public override void Rollback(IDictionary savedState)
		{
			base.Rollback(savedState);

			try
			{
				// The key is added only after every step has succeeded. After an earlier failure
				// the lookup yields null, File.Exists(null) is false, and nothing is deleted.
				string locationFile = (string)savedState["HelpEditorLocationFile"];

				if (File.Exists(locationFile))
				{
					// Only the location file is removed. The folder and the snippet remain.
					File.Delete(locationFile);
				}
			}
			catch (Exception)
			{
				//return if anything fails. We don't care about improving functionality
			}	
		}

		/// <summary>
		/// Unininstall the add-in.
		/// </summary>
		/// <param name="savedState">The saved state.</param>
		public override void Uninstall(IDictionary savedState)
		{
			base.Uninstall(savedState);			

			try
			{
				// Mono keeps no install state between runs: then the path is worked out again.
				string locationFile = (string)savedState["HelpEditorLocationFile"]
					?? Path.Combine(Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "BrireRen"), "HelpEditorLocation.txt");

				if (File.Exists(locationFile))
				{
					File.Delete(locationFile);
				}
			}
			catch (Exception)
			{
				//return if anything fails. We don't care about improving functionality
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">True if managed resources should be disposed.</param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();			
		}

	}

}
