/*
 * Builds the disk tree and supplies its display and sort rules. A "My computer" node is created
 * under the tree root with one child per drive. Each ready drive gets its top-level folders and
 * files and a watcher that keeps it up to date. Size and date formatting, plus a sort override,
 * read each node's ObjectType to decide what to show and where folders go.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Globalization;

using ARMSoft;
using ARMSoft.FlexibleTreeView;
using ARMSoft.FlexibleTreeView.Nodes;
using ARMSoft.FlexibleTreeView.Nodes.NodeProtection;
using ARMSoft.FlexibleTreeView.Filter;

namespace MultimediaExplorer
{
	internal class DiskManager
	{
		private const string MyComputer = "My computer";
		
		
		/// <summary>
		/// Drives that are not ready get only a label, with no children, ObjectInfo or watcher, so
		/// they stay empty until the tree is rebuilt.
		/// </summary>
		public static void FillDiskStructure(VisualControl pSample)
		{
			FileNode myComputerNode = (FileNode)pSample.CreateNode(MyComputer, pSample.ftvProjectFolder.Root, Properties.Resources.computer);
			myComputerNode.ObjectType = eDiskObjectType.MyComputer;
			
			FileNode lNode;
			DriveInfo[] drives = DriveInfo.GetDrives();
			foreach (DriveInfo lDrive in drives)
			{
				if (!lDrive.IsReady)
				{
					lNode = (FileNode)pSample.CreateNode(string.Format("{0} (Not ready)", lDrive.RootDirectory.Name), myComputerNode, Properties.Resources.hdd);
					lNode.ObjectType = eDiskObjectType.LocalDisk;
					
					continue;
				}
				
				// Root name comes first, then the volume label in brackets, e.g. "C:\ (System)".
				lNode = (FileNode)pSample.CreateNode(string.Format("{1} ({0})", lDrive.VolumeLabel, lDrive.RootDirectory.Name), myComputerNode, Properties.Resources.hdd);
				lNode.Description = "Local disk";
				lNode.ObjectType = eDiskObjectType.LocalDisk;
				// CreateWatcher casts ObjectInfo to a path string, so it must be set first.
				lNode.ObjectInfo = lDrive.RootDirectory.FullName;
				
				FillFiles(pSample, lNode, lDrive.RootDirectory.FullName);
				lNode.CreateWatcher(pSample);
			}
		}
		
		/// <summary>
		/// Folders become load-on-demand nodes and list their own contents on expand; files are
		/// added at once. Folder names ending ".tmp" are skipped by a case-sensitive suffix test,
		/// files by an exact Extension match.
		/// </summary>
		public static void FillFiles(VisualControl pSample, Node pParent, string pParentFolder)
		{
			try
			{
				foreach (string lFile in Directory.GetDirectories(pParentFolder))
				{
					if (!lFile.EndsWith(".tmp"))
						FileNode.CreateFolderNode(pSample, pParent, lFile);
				}
				DirectoryInfo lDirectoryInfo = new DirectoryInfo(pParentFolder);
				foreach (FileInfo lFileInfo in lDirectoryInfo.GetFiles())
				{
					if (lFileInfo.Extension != ".tmp")
					{
						FileNode.CreateFileNode(pSample, pParent, lFileInfo.FullName);
					}
				}
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message);
			}
			
			// A level-0 parent becomes a watched root: its path is stored and a watcher is
			// started.
			if (pParent.Level == 0)
			{
				((FileNode)pParent).ObjectInfo = pParentFolder;
				((FileNode)pParent).CreateWatcher(pSample);
			}
		}
		
		
		/// <summary>
		/// Only File nodes show a size; thresholds are 1024 and 1024000 with integer division, e.g.
		/// 2048 gives "2 Kb", 1023999 gives "999 Kb", 1500000 gives "1 Mb".
		/// </summary>
		public static string FormatFileSize(FormatValueEventArgs pArgs)
		{
			FileNode lFileNode = ((FileNode)pArgs.Node);
			if (lFileNode.ObjectType != eDiskObjectType.File)
				return string.Empty;
			if (lFileNode.Size < 1024)
				return string.Format("{0} b", lFileNode.Size);
			if (lFileNode.Size < 1024000)
				return string.Format("{0} Kb", lFileNode.Size/1024);
			
			return string.Format("{0} Mb", lFileNode.Size/1024000);
		}
		
		public static string FormatFileDate(FormatValueEventArgs pArgs)
		{
			FileNode lFileNode = ((FileNode)pArgs.Node);
			if (lFileNode.ObjectType == eDiskObjectType.MyComputer
			    || lFileNode.ObjectType == eDiskObjectType.LocalDisk)
			    return string.Empty;
			
			// Value must hold a DateTime; "g" gives short date and short time in the UI culture.
			return string.Format(((DateTime)pArgs.Value).ToString("g", CultureInfo.CurrentUICulture));
		}
		
		
		/// <summary>
		/// Acts only on a File paired with a Folder and puts the folder first when ascending: the
		/// folder gets Less. When descending the result flips and the folder gets Greater. Every
		/// other pair returns NoChanges, leaving the standard comparison in force.
		/// </summary>
		public static eCompareResult StandardNodePostCompareAudit(Node pNode1, Node pNode2, SortOrder pSortOrder)
		{
			eCompareResult retValue = eCompareResult.NoChanges;
			
			FileNode lNode1 = ((FileNode)pNode1);
			FileNode lNode2 = ((FileNode)pNode2);
			if ((lNode1.ObjectType == eDiskObjectType.File && lNode2.ObjectType == eDiskObjectType.Folder)
			    || (lNode2.ObjectType == eDiskObjectType.File && lNode1.ObjectType == eDiskObjectType.Folder))
			{
				if (pSortOrder == SortOrder.Ascending)
				{
					if (lNode1.ObjectType == eDiskObjectType.Folder)
						retValue = eCompareResult.Less;
					else retValue = eCompareResult.Greater;
				}
				else
				{
					if (lNode1.ObjectType == eDiskObjectType.Folder)
						retValue = eCompareResult.Greater;
					else retValue = eCompareResult.Less;
				}
			}
			
			return retValue;
		}
	}
}
