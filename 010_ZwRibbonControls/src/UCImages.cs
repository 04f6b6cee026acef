/*
 * Shows selectable button images as toggle buttons in panel. The built-in names come from
 * ZwWpfHelp.G_ImageNames, and more entries come from .bmp and .ico files in a temp-folder
 * directory named after the CUI file's MenuFileName. Clicking a toggle sends SELECT_USEFUL_COMMAND
 * with the image name and a size code, then shows that image in ImgCurrent. The Edit button opens
 * an image editor seeded with ImgCurrent's top-left 16x16 pixels. Incoming messages refresh
 * ImgCurrent, fill ZwWpfHelp.G_TempImage, or rescan the folder. UnInit removes the three
 * subscriptions and releases every button.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ZwRibbonBase;

namespace ZwRibbonControls
{
	public partial class UCImages : UserControl, IZwWpfMsg
	{
		private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

		/// <summary>
		/// Every toggle button created here, built-in or file-based, so UnInit can call UnInit on
		/// each one.
		/// </summary>
		private List<ZwRibbonControls.CUIControls.CUIToggleButton> m_UIButtons = new List<ZwRibbonControls.CUIControls.CUIToggleButton>();

		/// <summary>
		/// Full paths of files that already have a button; LoadFileImage skips these, so repeated
		/// scans add only new files.
		/// </summary>
		private List<string> m_FileImages = new List<string>();

		public ICUIFile CUIFile
		{
			get;
			set;
		}

		public List<List<ZwMacroGroup>> CommandsGroup
		{
			get;
			set;
		}

		public UCImages()
		{
			InitializeComponent();
			m_MsgCenter.SubscribeMsg(this, MsgType.REFLASH_CURRENTFILE_IMAGE);
			m_MsgCenter.SubscribeMsg(this, MsgType.REFLASH_FILEIMAGE);
			BtnEdit.Click += new RoutedEventHandler(BtnEdit_Click);
			BtnEdit.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3168", EnumResourceType.STRING_TABLE).ToString();
			BtnOut.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3346", EnumResourceType.STRING_TABLE).ToString();
			rBtnSmall.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3464", EnumResourceType.STRING_TABLE).ToString();
			rBtnLarge.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3465", EnumResourceType.STRING_TABLE).ToString();
			rBtnBoth.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3497", EnumResourceType.STRING_TABLE).ToString();
			BtnOut.Click += new RoutedEventHandler(BtnOut_Click);
			MouseLeftButtonDown += new MouseButtonEventHandler(UCImages_MouseLeftButtonDown);
			panel.ContextMenu = new System.Windows.Controls.ContextMenu();
			ZwUCHelp.ZwMenuItem menuItem = new ZwUCHelp.ZwMenuItem();
			ZwFrameWorkContextMenuCommand command = new ZwFrameWorkContextMenuCommand(panel, EnumContextMenu.DELIMAGE_NAME);
			// The resource key comes from G_CmdString_Map; when the lookup returns null, the key
			// string itself becomes the menu text.
			object resource = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.G_CmdString_Map[EnumContextMenu.DELIMAGE_NAME], EnumResourceType.STRING_TABLE);
			command.CommandText = (resource != null) ? resource.ToString() : ZwWpfHelp.G_CmdString_Map[EnumContextMenu.DELIMAGE_NAME];
			menuItem.Header = command.CommandText;
			menuItem.CommandParameter = panel;
			menuItem.Command = command;
			panel.ContextMenu.Items.Add(menuItem);
			m_MsgCenter.SubscribeMsg(this, MsgType.ADDDATA_FROM_SETUPFILE);
			// CUIFile is an uninitialized auto-property and is still null here, so this call
			// returns without adding anything; files are loaded by Init and on
			// ADDDATA_FROM_SETUPFILE.
			LoadFileImage();
		}

		public void UnInit()
		{
			m_MsgCenter.UnSubscribeMsg(this, MsgType.REFLASH_CURRENTFILE_IMAGE);
			m_MsgCenter.UnSubscribeMsg(this, MsgType.REFLASH_FILEIMAGE);
			m_MsgCenter.UnSubscribeMsg(this, MsgType.ADDDATA_FROM_SETUPFILE);
			panel.Children.Clear();
			foreach (ZwRibbonControls.CUIControls.CUIToggleButton mUIButton in m_UIButtons)
			{
				mUIButton.UnInit();
			}
			m_UIButtons.Clear();
		}

		private void UCImages_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
		}

		private void BtnOut_Click(object sender, RoutedEventArgs e)
		{
		}

		private void BtnEdit_Click(object sender, RoutedEventArgs e)
		{
			// Only acts when the enclosing CuiMainWnd has a current file; the editor is given that
			// file, not this control's CUIFile.
			CuiMainWnd mainWnd = ZwWpfHelp.FindVisualParent<CuiMainWnd>(this);
			if (mainWnd.CurrentFile != null)
			{
				ZwRibbonControls.CUIControls.ZwFrmImageEditor editor = new ZwRibbonControls.CUIControls.ZwFrmImageEditor();
				editor.CUIFile = mainWnd.CurrentFile;
				// Converting to Bgra32 fixes each pixel at 4 bytes in B, G, R, A order, so stride
				// is width times 4. Example: a 16-pixel-wide image has a 64-byte stride, and pixel
				// (3,2) starts at 2*64+3*4 = 140.
				BitmapSource bitmapSource = new FormatConvertedBitmap(ImgCurrent.Source as BitmapSource, PixelFormats.Bgra32, null, 0);
				int stride = bitmapSource.PixelWidth * 4;
				byte[] pixels = new byte[bitmapSource.PixelHeight * stride];
				bitmapSource.CopyPixels(pixels, stride, 0);
				System.Drawing.Bitmap image = editor.Image;
				// Copies at most the top-left 16x16 pixels; i is the column and j the row,
				// matching SetPixel(x, y).
				for (int i = 0; i < 16 && i < bitmapSource.PixelWidth; i++)
				{
					for (int j = 0; j < 16 && j < bitmapSource.PixelHeight; j++)
					{
						byte b = pixels[j * stride + i * 4 + 0];
						byte g = pixels[j * stride + i * 4 + 1];
						byte r = pixels[j * stride + i * 4 + 2];
						byte a = pixels[j * stride + i * 4 + 3];
						System.Drawing.Color color = System.Drawing.Color.FromArgb(a, r, g, b);
						image.SetPixel(i, j, color);
					}
				}
				editor.Image = image;
				editor.ShowDialog();
				// Runs after the modal dialog closes, so any image files the editor saved get
				// buttons. A returned CustomImage name is then loaded from its .bmp.
				LoadFileImage();
				if (!string.IsNullOrEmpty(editor.CustomImage))
				{
					ImgCurrent.Source = GetImageFromFile(editor.CustomImage);
				}
			}
		}

		private void LoadFileImage()
		{
			if (CUIFile != null)
			{
				// Path.GetTempPath ends with a directory separator, so appending MenuFileName
				// directly gives the folder path.
				string path = Path.GetTempPath() + (CUIFile as GarreBex.ZwCUIFile).MenuFileName;
				if (Directory.Exists(path))
				{
					string[] files = Directory.GetFiles(path);
					for (int i = 0; i < files.Length; i++)
					{
						string text = files[i];
						try
						{
							// The extension test ignores case, so .BMP and .Ico also match. If
							// creating the image throws, the empty catch skips that file before it
							// is recorded, and the next scan tries it again.
							if (!m_FileImages.Contains(text) && (string.Compare(Path.GetExtension(text), ".bmp", true) == 0 || string.Compare(Path.GetExtension(text), ".ico", true) == 0))
							{
								BitmapImage smallImageSource = new BitmapImage(new Uri(text, UriKind.Absolute));
								// The name without extension becomes the button's data and
								// tooltip; for example, "icon1.ico" becomes "icon1".
								string text2 = Path.GetFileNameWithoutExtension(text);
								ZwRibbonControls.CUIControls.CUIToggleButton cUIToggleButton = new ZwRibbonControls.CUIControls.CUIToggleButton();
								cUIToggleButton.IsSmall = true;
								cUIToggleButton.SmallImageSource = smallImageSource;
								cUIToggleButton.objData = text2;
								cUIToggleButton.ToolTip = text2;
								panel.Children.Add(cUIToggleButton);
								m_UIButtons.Add(cUIToggleButton);
								m_FileImages.Add(text);
								cUIToggleButton.IsCheckedChangeEvent += new ZwRibbonControls.CUIControls.CUIToggleButton.IsCheckedChangeHandle(btn_IsCheckedChangeEvent);
							}
						}
						catch (Exception)
						{
						}
					}
				}
			}
		}

		public void Init()
		{
			// Builds only while panel is empty, so repeated Init calls do not duplicate buttons.
			// Built-in images come first, then the file images.
			if (panel.Children.Count <= 0)
			{
				panel.Children.Clear();
				foreach (string gImageName in ZwWpfHelp.G_ImageNames)
				{
					ZwRibbonControls.CUIControls.CUIToggleButton toggleButton = new ZwRibbonControls.CUIControls.CUIToggleButton();
					toggleButton.IsSmall = true;
					// Prefers a 16x16 variant of the resource and falls back to the default size
					// when none is returned.
					toggleButton.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(gImageName, EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
					if (toggleButton.SmallImageSource == null)
					{
						toggleButton.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(gImageName, EnumResourceType.IMAGE) as ImageSource;
					}
					toggleButton.objData = gImageName;
					toggleButton.ToolTip = gImageName;
					panel.Children.Add(toggleButton);
					m_UIButtons.Add(toggleButton);
					toggleButton.IsCheckedChangeEvent += new ZwRibbonControls.CUIControls.CUIToggleButton.IsCheckedChangeHandle(btn_IsCheckedChangeEvent);
				}
				LoadFileImage();
			}
		}

		private void btn_IsCheckedChangeEvent(object sender, ZwWpfEventArgs e)
		{
			ZwRibbonControls.CUIControls.CUIToggleButton cUIToggleButton = sender as ZwRibbonControls.CUIControls.CUIToggleButton;
			// The size code is 1 when rBtnSmall is checked, 2 when rBtnLarge is checked, and 0
			// otherwise, for example when rBtnBoth is chosen.
			int lParam = 0;
			if (rBtnSmall.IsChecked.Value)
			{
				lParam = 1;
			}
			else
			{
				lParam = (rBtnLarge.IsChecked.Value ? 2 : 0);
			}
			ZwWpfHelp.m_MsgCenter.SendMessage(cUIToggleButton, null, MsgType.SELECT_USEFUL_COMMAND, cUIToggleButton.objData, lParam);
			ImgCurrent.Source = cUIToggleButton.SmallImageSource;
			// Unchecking straight away makes each toggle act as a momentary click instead of a
			// persistent selection.
			cUIToggleButton.IsChecked = false;
			bool isEnabled = ImgCurrent.Source != null;
			BtnEdit.IsEnabled = isEnabled;
			BtnOut.IsEnabled = isEnabled;
		}

		/// <summary>
		/// Looks for "&lt;name&gt;.ico" in the menu temp folder and returns the first frame whose
		/// size exactly equals size. It returns null if CUIFile is null, the file is missing, no
		/// frame matches, or decoding throws.
		/// </summary>
		private ImageSource GetImageFromFile2(string sName, System.Drawing.Size size)
		{
			ImageSource result = null;
			string text = sName + ".ico";
			if (CUIFile != null)
			{
				try
				{
					string text2 = Path.GetTempPath() + (CUIFile as GarreBex.ZwCUIFile).MenuFileName + "\\" + text;
					if (File.Exists(text2))
					{
						foreach (BitmapFrame frame in new IconBitmapDecoder(new Uri(text2, UriKind.Absolute), BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default).Frames)
						{
							if (frame.Width == (double)size.Width && frame.Height == (double)size.Height)
							{
								result = frame;
								break;
							}
						}
					}
				}
				catch (Exception)
				{
				}
				return result;
			}
			return result;
		}

		/// <summary>
		/// Returns "&lt;name&gt;.bmp" from the same folder at whatever size it has, or null when
		/// CUIFile is null or the file is absent.
		/// </summary>
		private ImageSource GetImageFromFile(string sName)
		{
			BitmapImage result = null;
			string text = sName + ".bmp";
			if (CUIFile != null)
			{
				string text2 = Path.GetTempPath() + (CUIFile as GarreBex.ZwCUIFile).MenuFileName + "\\" + text;
				if (File.Exists(text2))
				{
					result = new BitmapImage(new Uri(text2, UriKind.Absolute));
				}
				return result;
			}
			return result;
		}

		public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
		{
			m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
		}

		public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
		{
			m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
		}

		public void OnMessage(MsgType nId, object wParam, object lParam)
		{
			switch (nId)
			{
			case MsgType.REFLASH_CURRENTFILE_IMAGE:
			{
				string text = wParam.ToString();
				// Lookup order: a 16x16 resource, then a 16x16 .ico frame, then a .bmp. Edit and
				// Out are enabled only when one of these succeeds.
				ImgCurrent.Source = ZwWpfHelp.m_ResCenter.GetResource(text, EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
				if (ImgCurrent.Source == null)
				{
					ImgCurrent.Source = GetImageFromFile2(text, new System.Drawing.Size(16, 16));
					if (ImgCurrent.Source == null)
					{
						ImgCurrent.Source = GetImageFromFile(text);
					}
				}
				bool isEnabled = ImgCurrent.Source != null;
				BtnEdit.IsEnabled = isEnabled;
				BtnOut.IsEnabled = isEnabled;
				break;
			}
			case MsgType.REFLASH_FILEIMAGE:
				if (lParam != null && !string.IsNullOrEmpty(lParam.ToString()))
				{
					// Cleared first so that a failed lookup leaves the shared G_TempImage null
					// rather than holding an earlier image; ImgCurrent is not touched.
					ZwWpfHelp.G_TempImage = null;
					ZwWpfHelp.G_TempImage = GetImageFromFile2(lParam.ToString(), new System.Drawing.Size(16, 16));
					if (ZwWpfHelp.G_TempImage == null)
					{
						ZwWpfHelp.G_TempImage = GetImageFromFile(lParam.ToString());
					}
				}
				break;
			default:
				if (nId == MsgType.ADDDATA_FROM_SETUPFILE)
				{
					LoadFileImage();
				}
				break;
			}
		}
	}
}
