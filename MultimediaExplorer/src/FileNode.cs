/*
 * Tree node for the computer, a disk, a folder or a file, with the type, description, date, size
 * and underlying object. Static factories build folder nodes, which load lazily and keep a
 * DirectoryInfo in Tag, and file nodes, which get an icon and a size. A watched root node gets
 * file-system events on another thread. It finds the affected node by walking the relative path
 * one segment at a time, matching node text, then uses Invoke to add, detach or rename nodes on
 * the tree's thread.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;

using ARMSoft;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;

namespace MultimediaExplorer
{
	internal class FileNode : NodeEx
	{
		#region Constants
		private const string FolderDescription = "File Folder";
		#endregion
		#region Fields
		/// <summary>
		/// DiskManager reads this to decide formatting and folder-before-file ordering.
		/// </summary>
		public eDiskObjectType ObjectType;
		public string Description;
		public DateTime ChangeDate;
		public long Size;
		/// <summary>
		/// Holds a path string on watched roots and disks, a DirectoryInfo on folders and a
		/// FileInfo on files.
		/// </summary>
		public object ObjectInfo;
		
		#region Watcher
		private FileSystemWatcher FileChangesWatcher;
		private VisualControl Sample;
		#endregion
		#endregion
		#region Structures
		private delegate void RenameNodeHandler(Node pNode, string[] pObjects);
		private delegate void UpdateFileStructureHandler(Node pParent, string pFilePath);
		#endregion
		#region Watcher
		/// <summary>
		/// Needs ObjectInfo to hold a directory path string. It watches the whole subtree and
		/// handles creation, deletion and renaming, but not content changes.
		/// </summary>
		public void CreateWatcher(VisualControl pSample)
		{
			Sample = pSample;
			
			FileChangesWatcher = new FileSystemWatcher((string)ObjectInfo);
			FileChangesWatcher.IncludeSubdirectories = true;
			FileChangesWatcher.Created += new FileSystemEventHandler(watcher_Created);
			FileChangesWatcher.Deleted += new FileSystemEventHandler(watcher_Deleted);
			FileChangesWatcher.Renamed += new RenamedEventHandler(watcher_Renamed);
			FileChangesWatcher.EnableRaisingEvents = true;
		}
		
		private void watcher_Created(object sender, FileSystemEventArgs e)
		{
			// The item may already be gone by the time the event arrives, so it is checked before
			// any node is built.
			if (File.Exists(e.FullPath) || Directory.Exists((e.FullPath)))
			{
				FileNode lNode = FindObjectParentNode(e.Name);
				// A null result means the parent folder has no node, such as an unexpanded
				// folder's child, so the event is dropped.
				if (lNode != null)
				{
					try
					{
						// Updates run only through Invoke, that is, when the event arrives off the
						// tree's thread; any exception is swallowed.
						if (Sample.Tree.InvokeRequired)
							Sample.Tree.Invoke(new UpdateFileStructureHandler(UpdateFilesStructure), lNode, e.FullPath);
					}
					catch {}
				}
			}
		}
		
		private void UpdateFilesStructure(Node pParent, string pFilePath)
		{
			Node lNode = null;
			// Compares in lower case, so ".TMP" is skipped here too.
			if (System.IO.Path.GetExtension(pFilePath).ToLower() == ".tmp")
				return;
			
			if (File.Exists(pFilePath))
			{
				// A folder that has not loaded yet will list this file itself on expand, so adding
				// it now would duplicate it.
				if (pParent.LoadOnDemand)
					return;
				
				lNode = CreateFileNode(Sample, pParent, pFilePath);
			}
			else if (Directory.Exists(pFilePath))
			{
				lNode = CreateFolderNode(Sample, pParent, pFilePath);
			}

			if (lNode != null)
			{
				// After the node is attached, the tree is re-sorted so it takes its ordered
				// position.
				lNode.AttachTo(pParent);
				Sample.Tree.ReSort();
			}
		}
		
		private void watcher_Deleted(object sender, FileSystemEventArgs e)
		{
			FileNode lNode = FindObjectNode(e.Name);
			if (lNode != null)
			{
				try
				{
					if (Sample.Tree.InvokeRequired)
						Sample.Tree.Invoke(new Action<Node>(DetachNode), lNode);
				}
				catch {}
			}
		}
		
		private void DetachNode(Node pNode)
		{
			pNode.Detach();
		}
		
		private void watcher_Renamed(object sender, RenamedEventArgs e)
		{
			// Mono reports a folder moved into another folder as renamed; it is a delete and a create
			if (System.IO.Path.GetDirectoryName(e.Name) != System.IO.Path.GetDirectoryName(e.OldName))
			{
				// The delete event is rebuilt from the watcher root and the old relative name, so
				// the lookup finds the node at its former location.
				watcher_Deleted(sender, new FileSystemEventArgs(WatcherChangeTypes.Deleted, ((FileSystemWatcher)sender).Path, e.OldName));
				watcher_Created(sender, e);
				return;
			}
			string[] lNames = e.Name.Split(System.IO.Path.DirectorySeparatorChar);
			
			FileNode lNode = FindObjectNode(e.OldName);
			if (lNode != null)
			{
				try
				{
					if (Sample.Tree.InvokeRequired)
						Sample.Tree.Invoke(new RenameNodeHandler(
						        delegate(Node pNode, string[] pObjects)
						        {
						        	// The node text becomes the last path segment of the new name.
						        	pNode.Text = pObjects[pObjects.Length-1];
						        	// a renamed folder lists its files from its new path when it is expanded
						        	if (pNode.Tag is DirectoryInfo) pNode.Tag = ((FileNode)pNode).ObjectInfo = new DirectoryInfo(e.FullPath);
						        }), lNode, lNames);
				}
				catch {}
			}
		}
		#endregion
		
		#region Search
		/// <summary>
		/// A relative name like "Photos\a.jpg" is split into ["Photos","a.jpg"] and resolved from
		/// this node.
		/// </summary>
		private FileNode FindObjectNode(string pObjectFilePath)
		{
			string[] lSearchObjects = pObjectFilePath.Split(System.IO.Path.DirectorySeparatorChar);
			
			return FindObjectNodeCore(lSearchObjects);
		}
		
		private FileNode FindObjectParentNode(string pObjectFilePath)
		{
			System.Collections.Generic.List<string> lSearchObjects = new System.Collections.Generic.List<string>(pObjectFilePath.Split(System.IO.Path.DirectorySeparatorChar));
			// A single segment means the item sits directly under this watched node.
			if (lSearchObjects.Count==1)
				return this;
			
			lSearchObjects.RemoveAt(lSearchObjects.Count-1);
			return FindObjectNodeCore(lSearchObjects.ToArray());
		}
		
		/// <summary>
		/// Descends by matching child text one segment at a time and returns null as soon as a
		/// segment has no match.
		/// </summary>
		private FileNode FindObjectNodeCore(string[] pObjects)
		{
			FileNode lParentNode = this;
			foreach (string lName in pObjects)
			{
				lParentNode = lParentNode.FindChildNodeByText<FileNode>(lName, true);
				if (lParentNode == null)
				{
					break;
				}
			}
			
			return lParentNode;
		}
		#endregion
		
		#region File system
		#region Folders
		/// <summary>
		/// Size stays 0, and no image is passed, unlike file nodes.
		/// </summary>
		public static FileNode CreateFolderNode(VisualControl pSample, Node pParent, string pFolderPath)
		{
			DirectoryInfo lDirInfo = new DirectoryInfo(pFolderPath);
			
			FileNode lFolder = (FileNode)pSample.CreateNode(lDirInfo.Name, pParent);
			lFolder.ObjectInfo = lDirInfo;
			lFolder.Description = FolderDescription;
			lFolder.ChangeDate = lDirInfo.LastWriteTime;
			lFolder.ObjectType = eDiskObjectType.Folder;
			lFolder.Tag = lDirInfo;
			lFolder.LoadOnDemand = true;
			
			return lFolder;
		}
		#endregion
		
		#region File
		/// <summary>
		/// Reads the size and date from the file when the node is built; later changes to the file
		/// are not reflected.
		/// </summary>
		public static FileNode CreateFileNode(VisualControl pSample, Node pParent, string pFilePath)
		{
			FileNode lFileNode;
			
			FileInfo lInfo = new FileInfo(pFilePath);
			lFileNode = (FileNode)pSample.CreateNode(lInfo.Name, pParent);
			lFileNode.ObjectInfo = lInfo;
			
			lFileNode.Image = GetFileIcon(lInfo);
			lFileNode.Description = string.Empty;
			lFileNode.ChangeDate = lInfo.LastWriteTime;
			lFileNode.Size = lInfo.Length;
			lFileNode.ObjectType = eDiskObjectType.File;
			
			return lFileNode;
		}
		#endregion
		
		#region Images
		private static Bitmap GetFileIcon(FileInfo pFileInfo)
		{
			return IconReader.GetFileIcon(pFileInfo.Name, IconReader.IconSize.Small, false).ToBitmap();
		}
		#endregion
		#endregion
	}
}
