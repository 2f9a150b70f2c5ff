using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace AlbeRo.Design
{
	public class Layout
    {
		// vertical
		public const int PV_TOP = 1;
		public const int PV_MIDDLE = 2;
		public const int PV_BOTTOM = 3;

		// horizontal
		public const int PH_LEFT = 1;
		public const int PH_CENTRE = 2;
		public const int PH_RIGHT = 3;

		/// <summary>
		/// Late binding accepts any object with Left, Top, Width and Height, and fails at run time
		/// if one is missing. It covers the primary screen only, starting at (0,0).
		/// </summary>
		public static void FullScreen(ref object component)
		{
			NewLateBinding.LateSet(component, null, "Left", new object[] {
				0
			}, null, null);

			NewLateBinding.LateSet(component, null, "Top", new object[] {
				0
			}, null, null);

			NewLateBinding.LateSet(component, null, "Width", new object[] {
				Screen.PrimaryScreen.Bounds.Width
			}, null, null);

			NewLateBinding.LateSet(component, null, "Height", new object[] {
				Screen.PrimaryScreen.Bounds.Height
			}, null, null);
		}

		/// <summary>
		/// Only the reference's size is read, never its Left or Top, so results are offsets from
		/// the origin of whatever holds the component. A vertical or horizontal value other than 1,
		/// 2 or 3 leaves that axis unchanged.
		/// </summary>
		public static void Position(ref object component, ref object refObj, int vertical = PV_TOP, int horizontal = PH_LEFT, int offsetVertical = 0, int offsetHorizontal = 0)
		{
			if (vertical == PV_TOP)
			{
				NewLateBinding.LateSet(component, null, "top", new object[] {
					offsetVertical
				}, null, null);
			}
			else if (vertical == PV_MIDDLE)
			{
				// The division gives a Double. For example, a 600 reference and a 101 component
				// give 300 - 50.5 = 249.5 plus the offset, converted when assigned.
				NewLateBinding.LateSet(component, null, "top", new object[] {
					Operators.AddObject(
						Operators.SubtractObject(
							Operators.DivideObject(NewLateBinding.LateGet(refObj, null, "Height", new object[0], null, null, null), 2),
							Operators.DivideObject(NewLateBinding.LateGet(component, null, "Height", new object[0], null, null, null), 2)),
						offsetVertical)
				}, null, null);
			}
			else if (vertical == PV_BOTTOM)
			{
				// Top becomes the reference height less the component height plus the offset, so 600, 100 and 10 give 510.
				NewLateBinding.LateSet(component, null, "top", new object[] {
					Operators.AddObject(Operators.SubtractObject(NewLateBinding.LateGet(refObj, null, "Height", new object[0], null, null, null), NewLateBinding.LateGet(component, null, "Height", new object[0], null, null, null)), offsetVertical)
				}, null, null);
			}

			if (horizontal == PH_LEFT)
			{
				NewLateBinding.LateSet(component, null, "left", new object[] {
					offsetHorizontal
				}, null, null);
			}
			else if (horizontal == PH_CENTRE)
			{
				NewLateBinding.LateSet(component, null, "left", new object[] {
					Operators.AddObject(
						Operators.SubtractObject(
							Operators.DivideObject(NewLateBinding.LateGet(refObj, null, "Width", new object[0], null, null, null), 2),
							Operators.DivideObject(NewLateBinding.LateGet(component, null, "Width", new object[0], null, null, null), 2)),
						offsetHorizontal)
				}, null, null);
			}
			else if (horizontal == PH_RIGHT)
			{
				NewLateBinding.LateSet(component, null, "left", new object[] {
					Operators.AddObject(Operators.SubtractObject(NewLateBinding.LateGet(refObj, null, "width", new object[0], null, null, null), NewLateBinding.LateGet(component, null, "width", new object[0], null, null, null)), offsetHorizontal)
				}, null, null);
			}
		}
	}
}
