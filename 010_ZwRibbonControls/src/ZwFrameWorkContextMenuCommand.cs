/*
 * Handles a context-menu entry bound to a framework element. Execute does nothing without an
 * element. For DELIMAGE_NAME it runs an image import, and the remaining enum values do nothing.
 */
using System.Windows;
using ZwRibbonBase;

namespace ZwRibbonControls
{
	public class ZwFrameWorkContextMenuCommand : RibbonCommand
	{
		private EnumContextMenu m_MenuCommand;

		private FrameworkElement m_obj;

		private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

		public ZwFrameWorkContextMenuCommand(FrameworkElement obj, EnumContextMenu eCmd)
		{
			m_obj = obj;
			m_MenuCommand = eCmd;
		}

		public override void Execute(object parameter)
		{
			if (m_obj == null)
			{
				return;
			}
			switch (m_MenuCommand)
			{
			case EnumContextMenu.DELIMAGE_NAME:
			{
				// Several .bmp or .ico files can be chosen. They are handed to
				// G_MainTree.ImageImport only after OK, and only when that tree exists.
				System.Windows.Forms.OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog
				{
					Filter = "BMP|*.bmp|ICON|*.ico",
					AutoUpgradeEnabled = true,
					Multiselect = true,
					AddExtension = true
				};
				if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK && ZwUCHelp.G_MainTree != null)
				{
					ZwUCHelp.G_MainTree.ImageImport(openFileDialog.FileNames);
				}
				break;
			}
			}
		}
	}
}
