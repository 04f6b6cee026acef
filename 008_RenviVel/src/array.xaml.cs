/*
 * Builds a dialog that previews two array layouts as the user types. The rectangular preview
 * clones a base rectangle into a fixed 7 by 5 grid, and the polar preview sets 40 small rectangles
 * around a circle. Each clone is driven only by data bindings to the input boxes, and their
 * converters decide its visibility and render transform. The TextChanged handlers keep item count,
 * angle to fill and angle between items consistent, and the combo box selects which of the three
 * is recomputed from the other two. OK and Cancel close the window with a dialog result.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using System.Windows.Data;
using System.Globalization;

namespace RenviVel
{
	public partial class Array : Window
	{
		/// <summary>
		/// Stays false until InitializeComponent returns, so TextChanged raised while the markup is
		/// loading skips the cross-updates that read other boxes and the combo box.
		/// </summary>
		private bool m_bInitialized;
		/// <summary>
		/// One slot per grid cell except row 1, column 1, which the base rectangle itself occupies:
		/// 7*5-1 = 34 clones.
		/// </summary>
		readonly Rectangle[] m_arrRecRec = new Rectangle[7*5-1];
		readonly Rectangle[] m_arrPolarRec = new Rectangle[40];

		public Array()
		{
            // Merged before InitializeComponent so resources referenced from the markup resolve
            // against the current skin.
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
			this.InitializeComponent();
			m_bInitialized = true;
			// Insert code required on object creation below this point.
			var bindingRecRow = new Binding("Text"){Source = tbRecRow};
			var bindingRecCol = new Binding("Text"){Source = tbRecCol};
			var bindingRecRowOffset = new Binding("Text"){Source = tbRecRowOffset};
			var bindingRecColOffset = new Binding("Text"){Source = tbRecColOffset};
			var bindingRecAngle = new Binding("Text"){Source = tbRecAngle};
			for (short i = 0; i < 7;  ++i)
			{
				for (short j = 0; j < 5; ++j)
				{
					// The cell at i=0, j=0 is the base rectangle, so no clone is made for it.
					if (i == 0 && j == 0)
						continue;
                    // Shifts the flat index down by one for the skipped cell, e.g. i=1, j=2 gives
                    // 6, and i=6, j=4 gives 33, the last slot.
                    short nRecIdx = (short)(i * 5 + j - 1);
					m_arrRecRec[nRecIdx] = new Rectangle();
					m_arrRecRec[nRecIdx].Width = BaseRecRectangle.Width;
					m_arrRecRec[nRecIdx].Height = BaseRecRectangle.Height;
					m_arrRecRec[nRecIdx].Stroke = new SolidColorBrush(Colors.Gray);
					// Every clone starts on the base rectangle's position; only its render
					// transform moves it to its cell.
					Canvas.SetLeft(m_arrRecRec[nRecIdx], Canvas.GetLeft(BaseRecRectangle));
					Canvas.SetTop(m_arrRecRec[nRecIdx], Canvas.GetTop(BaseRecRectangle));
					RecCanvas.Children.Add(m_arrRecRec[nRecIdx]);
					m_arrRecRec[nRecIdx].DataContext = new CRecPos(i, j);

					var bindingRecVisibility = new MultiBinding();
					bindingRecVisibility.Converter = new RecIdx2VisibleConverter();
					// The converter gets the cell's 1-based row and column, so it can compare them
					// with the typed totals.
					bindingRecVisibility.ConverterParameter = m_arrRecRec[nRecIdx].DataContext;
					bindingRecVisibility.Mode = BindingMode.OneWay;
					bindingRecVisibility.Bindings.Add(bindingRecRow);
					bindingRecVisibility.Bindings.Add(bindingRecCol);
					m_arrRecRec[nRecIdx].SetBinding(Shape.VisibilityProperty, bindingRecVisibility);

					var bindingRecTransform = new MultiBinding();
					bindingRecTransform.Converter = new RecRenderTransfromConverter();
					// The rectangle itself is passed because the converter needs both its size and
					// its grid position from the DataContext.
					bindingRecTransform.ConverterParameter = m_arrRecRec[nRecIdx];
					bindingRecTransform.Mode = BindingMode.OneWay;
					bindingRecTransform.Bindings.Add(bindingRecRow);
					bindingRecTransform.Bindings.Add(bindingRecCol);
					bindingRecTransform.Bindings.Add(bindingRecRowOffset);
					bindingRecTransform.Bindings.Add(bindingRecColOffset);
					bindingRecTransform.Bindings.Add(bindingRecAngle);
					m_arrRecRec[nRecIdx].SetBinding(Shape.RenderTransformProperty, bindingRecTransform);

				}
			}

			
			var bindingPolarNumber = new Binding("Text"){Source = tbNumber, Mode = BindingMode.OneWay};
			var bindingPolarAngleToFill = new Binding("Text"){Source = tbAngleToFill, Mode = BindingMode.OneWay};
			var bindingPolarAngleBetween = new Binding("Text"){Source = tbAngleBetweenItems, Mode = BindingMode.OneWay};
			var bindingPolarCenterX = new Binding("Text"){Source = tbCenterX, Mode = BindingMode.OneWay};
			var bindingPolarCenterY = new Binding("Text"){Source = tbCenterY, Mode = BindingMode.OneWay};
			var bindingPolarBaseX = new Binding("Text") { Source = tbBaseX, Mode = BindingMode.OneWay };
			var bindingPolarBaseY = new Binding("Text") { Source = tbBaseY, Mode = BindingMode.OneWay };
			var bindingPolarNeedRotate = new Binding("IsChecked") { Source = cbNeedRotate,Mode = BindingMode.OneWay };
			var bindingPolarRotateBasePoint = new Binding("IsChecked") { Source = cb_basepoint, Mode = BindingMode.OneWay };


			// Forty items are created up front; the bindings below hide or move them as the inputs
			// change.
			for (short i = 0; i < m_arrPolarRec.Length; ++i)
			{
				m_arrPolarRec[i] = new Rectangle();
				m_arrPolarRec[i].Width = 20;
				m_arrPolarRec[i].Height = 10;
				m_arrPolarRec[i].Margin = new Thickness(0);
				PolarCanvas.Children.Add(m_arrPolarRec[i]);
				// With a size of 20 by 10, Left 105 and Top 60 put the centre at (115, 65), the
				// point the polar converter rotates.
				Canvas.SetLeft(m_arrPolarRec[i], 105);
				Canvas.SetTop(m_arrPolarRec[i], 60);
				var bindingPolarVisibility = new Binding("Text") { Source = tbNumber, Mode = BindingMode.OneWay };
				bindingPolarVisibility.Converter = new PolarIdx2VisibleConverter();
				bindingPolarVisibility.ConverterParameter = i;
				m_arrPolarRec[i].SetBinding(UIElement.VisibilityProperty, bindingPolarVisibility);

				var bindingPolarStroke = new Binding("Text") { Source = tbNumber, Mode = BindingMode.OneWay };
				bindingPolarStroke.Converter = new PolarIdx2StrokeConverter();
				bindingPolarStroke.ConverterParameter = i;
				m_arrPolarRec[i].SetBinding(Shape.StrokeProperty, bindingPolarStroke);

				var bindingPolarTransform = new MultiBinding();
				bindingPolarTransform.Converter = new PolarRenderTransfromConverter();
				bindingPolarTransform.ConverterParameter = i;
				bindingPolarTransform.Mode = BindingMode.OneWay;
				bindingPolarTransform.Bindings.Add(bindingPolarNumber);
				bindingPolarTransform.Bindings.Add(bindingPolarAngleToFill);
				bindingPolarTransform.Bindings.Add(bindingPolarAngleBetween);
				bindingPolarTransform.Bindings.Add(bindingPolarCenterX);
				bindingPolarTransform.Bindings.Add(bindingPolarCenterY);
				bindingPolarTransform.Bindings.Add(bindingPolarBaseX);
				bindingPolarTransform.Bindings.Add(bindingPolarBaseY);
				bindingPolarTransform.Bindings.Add(bindingPolarNeedRotate);
				bindingPolarTransform.Bindings.Add(bindingPolarRotateBasePoint);
				m_arrPolarRec[i].SetBinding(UIElement.RenderTransformProperty, bindingPolarTransform);
				// Rotation from the transform group then spins each item about its own centre.
				m_arrPolarRec[i].RenderTransformOrigin = new Point(.5, .5);

			}

			var bindingPolarTooMuch = new Binding("Text") { Source = tbNumber, Mode = BindingMode.OneWay };
			bindingPolarTooMuch.Converter = new PolarNumber2VisibleConverter();
			tblkNotifyTooMuch.SetBinding(UIElement.VisibilityProperty, bindingPolarTooMuch);
			tbNumber.LostFocus += ResourceDictionaryShared.UInt32CheckLostFocusInternal;
			tbAngleToFill.LostFocus += ResourceDictionaryShared.DoubleCheckLostFocusInternal;
			tbAngleBetweenItems.LostFocus += ResourceDictionaryShared.DoubleCheckLostFocusInternal;
		}


		private void Array_NumberTextChanged(object sender, TextChangedEventArgs e)
		{
			// Called first with the 1 to uint.MaxValue range, before the m_bInitialized check.
			ResourceDictionaryShared.UInt32InputTextChangedInternal(sender, e, 1u, uint.MaxValue);
			if (!m_bInitialized)
				return;
			try
			{
				// The selected index names the derived value: 0 recomputes angle between items, 1
				// recomputes angle to fill, and 2 leaves the count as the result of the other
				// handlers.
				switch (cbPolarData.SelectedIndex)
				{
					// For example, 360 to fill with 8 items gives 45 between items.
					case 0:tbAngleBetweenItems.Text = Math.Abs(Convert.ToDouble(tbAngleToFill.Text)/Convert.ToUInt32(tbNumber.Text)).ToString();
						break;
					case 1: {
						// The count minus one gives the number of gaps; for example, 60 between
						// with 8 items gives 420.
						var angletofill = Convert.ToDouble(tbAngleBetweenItems.Text)*(Convert.ToUInt32(tbNumber.Text) - 1);
						// The fill is capped at a full circle and the spacing is respread: 420
						// becomes 360, and the spacing becomes 360/7, about 51.43.
						if (angletofill > 360)
						{
							tbAngleToFill.Text = "360";
							tbAngleBetweenItems.Text =
								Math.Abs(360d / (Convert.ToUInt32(tbNumber.Text) - 1)).ToString();
						}
						else
						{
							tbAngleToFill.Text = angletofill.ToString();
						}
					}
						break;
					case 2:
						break;
				}
			}
			catch
			{
				// Any conversion failure, such as an empty box throwing FormatException, blanks
				// the derived box instead of leaving a stale value. Assigning Text raises that
				// box's TextChanged as well.
				switch (cbPolarData.SelectedIndex)
				{
					case 0:
						tbAngleBetweenItems.Text = "";
						break;
					case 1:
						tbAngleToFill.Text = "";
						break;
					case 2:
						break;
				}
				
			}
			
		}

		private void Array_AngleToFillTextChanged(object sender, TextChangedEventArgs e)
		{
			ResourceDictionaryShared.AngleInputTextChangedInternal(sender, e, true, double.MinValue, double.MaxValue);
			if (!m_bInitialized)
				return;
			try
			{
				switch (cbPolarData.SelectedIndex)
				{
					case 0:
						tbAngleBetweenItems.Text = Math.Abs(Convert.ToDouble(tbAngleToFill.Text)/Convert.ToUInt32(tbNumber.Text)).ToString();
						break;
					case 1:
						break;
					case 2:
						// Convert.ToUInt32 rounds the quotient to the nearest integer: 360 to fill
						// at 45 between gives 8 + 1 = 9 items. A zero spacing gives Infinity,
						// which throws OverflowException and blanks the count.
						tbNumber.Text =
						Convert.ToUInt32(Math.Abs(Convert.ToDouble(tbAngleToFill.Text) / Convert.ToDouble(tbAngleBetweenItems.Text)) + 1).ToString();
						break;
				}
			}
			catch
			{
				switch (cbPolarData.SelectedIndex)
				{
					case 0:
						tbAngleBetweenItems.Text = "";
						break;
					case 1:
						break;
					case 2:
						tbNumber.Text = "";
						break;
				}
			}
		}

		private void Array_AngleBetweenItemsTextChanged(object sender, TextChangedEventArgs e)
		{
			ResourceDictionaryShared.UAngleInputTextChangedInternal(sender, e, double.MinValue, double.MaxValue);
			if (!m_bInitialized)
				return;
			try
			{
				switch (cbPolarData.SelectedIndex)
				{
					case 0:
						break;
					case 1:
					{
						// Same gap arithmetic as the count handler, but here the spacing is the
						// changed value.
						var angletofill = Convert.ToDouble(tbAngleBetweenItems.Text) * (Convert.ToUInt32(tbNumber.Text) - 1);
						if (angletofill > 360)
						{
							tbAngleToFill.Text = "360";
							// When the span would exceed 360, the count is cut to fit: 50 between
							// gives 360/50 = 7.2, rounded to 7, plus one, so 8 items.
							tbNumber.Text =
								(Convert.ToUInt32((Math.Abs(360/Convert.ToDouble(tbAngleBetweenItems.Text)))) + 1).ToString();
						}
						else
						{
							tbAngleToFill.Text = angletofill.ToString();
						}
					}
						break;
					case 2:
						tbNumber.Text =
							Convert.ToUInt32(Math.Abs(Convert.ToDouble(tbAngleToFill.Text) / Convert.ToDouble(tbAngleBetweenItems.Text)) + 1).ToString();
						break;
				}
			}
			catch
			{
				switch (cbPolarData.SelectedIndex)
				{
					case 0:
						break;
					case 1:
						tbAngleToFill.Text = "";
						break;
					case 2:
						tbNumber.Text = "";
						break;
				}
			}
		}

        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            // A caller reading the ShowDialog result gets true for OK and false for Cancel.
            this.DialogResult = true;
            this.Close();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

	}

	public class RecIdx2VisibleConverter: IMultiValueConverter
	{
		public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
            // Shows a clone only when both totals parse and are positive and its 1-based row and
            // column fall within them. For example, 3 rows by 2 columns shows cells up to (3, 2),
            // which is 5 clones beside the base.
            if (!values.Cast<string>().Any(string.IsNullOrEmpty))
            {
                short totalRow = 0;
                short totalCol = 0;
                if (Int16.TryParse((string)values[0], out totalRow) && Int16.TryParse((string)values[1], out totalCol))
                {
					var recPos = (CRecPos)parameter;
					// Totals above 7 rows or 5 columns show all clones, since no more exist.
					if (totalRow > 0 && totalCol > 0 && recPos.Row <= totalRow && recPos.Col <= totalCol)
						return Visibility.Visible;
                }
            }
			return Visibility.Hidden;
		}

		public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}

	public class RecRenderTransfromConverter : IMultiValueConverter
	{
		public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			var transform = new TranslateTransform();
            if (!values.Cast<string>().Any(string.IsNullOrEmpty))
            {
                uint totalRow = 0;
                uint totalCol = 0;
                double rowOffset = 0;
                double colOffset = 0;
				double angle = 0;
                if (UInt32.TryParse((string)values[0], out totalRow)
                    && UInt32.TryParse((string)values[1], out totalCol)
                    && Double.TryParse((string)values[2], out rowOffset)
                    && Double.TryParse((string)values[3], out colOffset)
					&& Double.TryParse((string)values[4], out angle))
                {
                    var rec = parameter as Rectangle;
                    var recpos = (CRecPos) rec.DataContext;
                    // Only the sign of each offset is used; the preview spacing is fixed at 1.5
                    // widths across and 2 heights down.
                    rowOffset = rowOffset < 0 ? -1 : 1;
                    colOffset = colOffset < 0 ? -1 : 1;
					// Converted to radians and negated, so a positive angle turns the grid
					// counterclockwise on the y-down screen.
					angle = angle * Math.PI / 180 * -1;

					if (totalRow > 0 && totalCol > 0 && recpos.Row <= totalRow && recpos.Col <= totalCol)
					{
						transform.X = rec.Width * 1.5 * (recpos.Col - 1) * colOffset;
						// Negated so that a positive row offset stacks rows upward on screen.
						transform.Y = rec.Height * 2 * (recpos.Row - 1) * rowOffset * -1;
						// Rotates the cell's offset about the base rectangle through polar form.
						// For example, width 20, column 3 gives X = 60, and at 90 degrees the
						// angle becomes -pi/2, which moves the cell to about (0, -60), straight
						// up.
						var sita = Math.Atan2(transform.Y, transform.X);
						var lenth = Math.Sqrt(transform.X * transform.X + transform.Y * transform.Y);
						transform.X = lenth * Math.Cos(sita + angle);
						transform.Y = lenth * Math.Sin(sita + angle);
					}
                }
            }
			return transform;
		}

		public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}

	class CRecPos
	{
		public CRecPos(short i, short j)
		{
			// Stores 1-based positions, so the base cell is (1, 1).
			Row = (short)(i + 1);
			Col = (short)(j + 1);
		}

		public short Row { get; set; }

		public short Col { get; set; }
	}

	public class PolarRenderTransfromConverter : IMultiValueConverter
	{


		public object Convert(
		  object[] values,
		  Type targetType,
		  object parameter,
		  CultureInfo culture)
		{
			var transforms = new TransformGroup();
			var translateTransform = new TranslateTransform();
			var rotateTransform = new RotateTransform();
		    uint number;
            double angleToFill;
            double angleBetween;
            double centerX;
            double centerY;
            double baseX;
            double baseY;
            // The last two values come from IsChecked bindings, so they are cast to bool rather
            // than parsed.
            bool isNeedRotate = (bool)values[7];
			bool isRotateBasePoint = (bool)values[8];
			var index = System.Convert.ToUInt32(parameter);

            // Items at or beyond the typed count get a bare translation, which leaves them in
            // place.
            if (!(UInt32.TryParse((string)values[0], out number) && index < number))
                return translateTransform;
            
            // If any angle or coordinate fails to parse, the empty group is returned, so no
            // transform is applied.
            if (!(Double.TryParse((string)values[1], out angleToFill) &&
				Double.TryParse((string)values[2], out angleBetween) &&
			  Double.TryParse((string)values[3], out centerX) &&
			  Double.TryParse((string)values[4], out centerY) &&
			  Double.TryParse((string)values[5], out baseX) &&
			  Double.TryParse((string)values[6], out baseY)))
                return transforms;
	        // Negated so that a positive spacing steps items counterclockwise on screen, as the
	        // position step below does.
	        var rotateAngles = index*angleBetween*-1;
			if (isNeedRotate)
			{
				if (isRotateBasePoint)
				{
					rotateTransform.Angle = rotateAngles;
				}
				else
				{
					// Subtracts the direction from centre to base point in degrees. For example, a
					// base point straight to the right of the centre adds nothing, and one at
					// atan2 = 90 adds a further -90.
					rotateTransform.Angle = rotateAngles -
					   180 * Math.Atan2(baseY - centerY, baseX - centerX) / Math.PI;
				}
				transforms.Children.Add(rotateTransform);
			}

			// The item's centre, from Left 105 and Top 60 plus half its 20 by 10 size, is rotated
			// about the fixed point (65, 65) on a 50 pixel radius. The centre and base coordinates
			// affect only the rotation angle, not this position.
			Point pos = new Point(115, 65);
			pos = Matrix.Multiply(Matrix.Identity, new RotateTransform(-1 * rotateAngles, 65, 65).Value).Transform(pos);
			translateTransform.X = pos.X - 115;
			// The Y difference is flipped, which turns the step counterclockwise. For example,
			// index 1 at 90 degrees rotates (115, 65) to (65, 115), which gives X = -50 and Y =
			// -50, the top of the circle.
			translateTransform.Y = 65 - pos.Y;
			transforms.Children.Add(translateTransform);
            return transforms;
		}

		public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
