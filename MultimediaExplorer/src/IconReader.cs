namespace MultimediaExplorer
{
	using System;
	using System.Runtime.InteropServices;
	using System.Drawing;


	/// <summary>
	/// Provides static methods to read system icons for both folders and files.
	/// </summary>
	public class IconReader
	{
		/// <summary>
		/// Options to specify the size of icons to return.
		/// </summary>
		public enum IconSize{
			/// <summary>
			/// Specify large icon - 32 pixels by 32 pixels.
			/// </summary>        
			Large=0,
			/// <summary>
			/// Specify small icon - 16 pixels by 16 pixels.
			/// </summary>        
			Small=1
		}

		/// <summary>
		/// Options to specify whether folders should be in the open or closed state.
		/// </summary>
		public enum FolderType{
			/// <summary>
			/// Specify open folder.
			/// </summary>        
			Open=0,
			/// <summary>
			/// Specify closed folder.
			/// </summary>        
			Closed=1
		}

		/// <summary>
		/// Returns an icon for a given file - indicated by the name parameter.
		/// </summary> 
		/// <param name="name">Pathname for file.</param>
		/// <param name="size">Large or small</param>
		/// <param name="linkOverlay">Whether to include the link icon</param>
		/// <returns>System.Drawing.Icon</returns>
		public static Icon GetFileIcon(string name, IconSize size, bool linkOverlay)
		{            
			Shell32.SHFILEINFO shfi = new Shell32.SHFILEINFO();                                                                        
			// SHGFI_USEFILEATTRIBUTES makes the shell choose the icon from the name and the
			// attributes passed, so the file need not exist.
			uint flags = Shell32.SHGFI_ICON | Shell32.SHGFI_USEFILEATTRIBUTES;

			// Flags are combined with +, which matches | only while each bit is added once; adding
			// a bit already set would carry into another flag.
			if (true == linkOverlay) flags += Shell32.SHGFI_LINKOVERLAY;            

			/* Check the size specified for return. */                        
			if( IconReader.IconSize.Small == size )       
			{
				flags += Shell32.SHGFI_SMALLICON ;       
			}                  
			else 
			{        
				flags += Shell32.SHGFI_LARGEICON ;                                     
			}              
            

			// The struct size tells the shell how much it may write into shfi; if no icon is
			// found, hIcon stays zero and Icon.FromHandle below throws.
			Shell32.SHGetFileInfo(name, 
				128,
				ref shfi, 
				(uint)Marshal.SizeOf(shfi), 
				flags );                		
		

			// Copy (clone) the returned icon to a new object, thus allowing us      
			// to call DestroyIcon to release the unmanaged resources associated      
			// with the existing icon     
			Icon icon = (Icon) System.Drawing.Icon.FromHandle(shfi.hIcon).Clone();
			// This must stay after Clone: FromHandle does not own the handle, so destroying it
			// first would leave the clone built from a released handle.
			User32.DestroyIcon( shfi.hIcon );        // Cleanup
			return icon;            
		}

		/// <summary>
		/// Used to access system folder icons.
		/// </summary> 
		/// <param name="size">Specify large or small icons.</param>
		/// <param name="folderType">Specify open or closed FolderType.</param>
		/// <returns>System.Drawing.Icon</returns>
		public static Icon GetFolderIcon(IconSize size, FolderType folderType )
		{
			uint flags = Shell32.SHGFI_ICON | Shell32.SHGFI_USEFILEATTRIBUTES;
   
			if (FolderType.Open == folderType)
			{
				// Without SHGFI_OPENICON the closed folder icon is returned.
				flags += Shell32.SHGFI_OPENICON;
			}
			if (IconReader.IconSize.Small == size)
			{
				flags += Shell32.SHGFI_SMALLICON ;   
			}
			else 
			{    
				flags += Shell32.SHGFI_LARGEICON ;   
			}  
   
   
			// Get the folder icon
			Shell32.SHFILEINFO shfi = new Shell32.SHFILEINFO();        
			// A null path with the directory attribute asks for the generic folder icon;
			// USEFILEATTRIBUTES keeps the shell from looking at the disk.
			Shell32.SHGetFileInfo(null, 
				Shell32.FILE_ATTRIBUTE_DIRECTORY,
				ref shfi, 
				(uint)Marshal.SizeOf(shfi), 
				flags );                
   
			Icon.FromHandle(shfi.hIcon);        // Get icon for the handle
			Icon icon = (Icon) Icon.FromHandle(shfi.hIcon).Clone();
			User32.DestroyIcon( shfi.hIcon );        // Cleanup
			return icon;        
		}                
	}

	/// <summary>
	/// Wraps necessary functions imported from User32.dll.
	/// </summary>
	public class User32
	{
		/// <summary>
		/// Provides access function to required API function.
		/// </summary>
		[DllImport("User32.dll", EntryPoint="DestroyIcon")]
		public static extern int DestroyIcon(IntPtr hIcon); 
	}
	
}
