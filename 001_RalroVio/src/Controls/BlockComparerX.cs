/*
 * Sorts Block objects by snapping each Location down to a grid of Drawable.ORDER_SIZE cells and
 * comparing the cells. BlockComparerX goes row by row (cell Y, then cell X), and BlockComparerY
 * goes column by column (cell X, then cell Y). Blocks in the same cell fall back to their exact
 * coordinates, X first and then Y, in both comparers. If either argument is not a Block, the
 * result is -1.
 */
using System.Collections;

namespace RalroVio.Controls
{
	public class BlockComparerX : System.Collections.IComparer
	{

		#region IComparer Members

		int System.Collections.IComparer.Compare(object x, object y)
		{
			if (x is Block && y is Block)
			{
				Block ob2 = (Block)y;
				Block ob1 = (Block)x;
				int valB1;
				// X - X % ORDER_SIZE gives the cell origin for non-negative coordinates; if
				// ORDER_SIZE were 10, X = 37 would give 30.
				int valA1 = ob1.Location.X - ob1.Location.X % Drawable.ORDER_SIZE;
				valB1 = ob1.Location.Y - ob1.Location.Y % Drawable.ORDER_SIZE;
				int valA2 = ob2.Location.X - ob2.Location.X % Drawable.ORDER_SIZE;
				int valB2 = ob2.Location.Y - ob2.Location.Y % Drawable.ORDER_SIZE;

				// Same cell: compare the exact points, by X, and by Y only when X is equal.
				if (valA1 == valA2 & valB1 == valB2)
				{
					valA1 = ob1.Location.X;
					valB1 = ob1.Location.Y;
					valA2 = ob2.Location.X;
					valB2 = ob2.Location.Y;

					if (valB1 == valB2 & valA1 == valA2) return 0;
					if (valB1 == valB2 & valA1 < valA2) return -1;
					if (valB1 == valB2 & valA1 > valA2) return 1;
					if (valA1 == valA2 & valB1 < valB2) return -1;
					if (valA1 == valA2 & valB1 > valB2) return 1;
					if (valB1 > valB2 & valA1 < valA2) return -1;
					if (valB1 > valB2 & valA1 > valA2) return 1;
					if (valB1 < valB2 & valA1 < valA2) return -1;
					if (valB1 < valB2 & valA1 > valA2) return 1;

					return 0;
				}
				// Different cells: a higher cell row sorts later whatever the columns, so cell Y
				// decides and cell X only breaks ties.
				if (valB1 == valB2 & valA1 < valA2) return -1;
				if (valB1 == valB2 & valA1 > valA2) return 1;
				if (valA1 == valA2 & valB1 < valB2) return -1;
				if (valA1 == valA2 & valB1 > valB2) return 1;
				if (valB1 > valB2 & valA1 < valA2) return 1;
				if (valB1 > valB2 & valA1 > valA2) return 1;
				if (valB1 < valB2 & valA1 < valA2) return -1;
				if (valB1 < valB2 & valA1 > valA2) return -1;

				return 1;
			}
			return -1;


		}

		#endregion
	}

	public class BlockComparerY : System.Collections.IComparer
	{
		#region IComparer Members

		int System.Collections.IComparer.Compare(object x, object y)
		{
			if (x is Block && y is Block)
			{
				Block ob2 = (Block)y;
				Block ob1 = (Block)x;
				int valB1;
				int valA1 = ob1.Location.X - ob1.Location.X % Drawable.ORDER_SIZE;
				valB1 = ob1.Location.Y - ob1.Location.Y % Drawable.ORDER_SIZE;
				int valA2 = ob2.Location.X - ob2.Location.X % Drawable.ORDER_SIZE;
				int valB2 = ob2.Location.Y - ob2.Location.Y % Drawable.ORDER_SIZE;

				if (valA1 == valA2 & valB1 == valB2)
				{
					valA1 = ob1.Location.X;
					valB1 = ob1.Location.Y;
					valA2 = ob2.Location.X;
					valB2 = ob2.Location.Y;

					if (valA1 == valA2 & valB1 == valB2) return 0;
					if (valA1 == valA2 & valB1 < valB2) return -1;
					if (valA1 == valA2 & valB1 > valB2) return 1;
					if (valB1 == valB2 & valA1 < valA2) return -1;
					if (valB1 == valB2 & valA1 > valA2) return 1;
					if (valA1 > valA2 & valB1 < valB2) return 1;
					if (valA1 > valA2 & valB1 > valB2) return 1;
					if (valA1 < valA2 & valB1 < valB2) return -1;
					if (valA1 < valA2 & valB1 > valB2) return -1;

					return 0;
				}
				// Cell X decides first; cell Y only breaks ties within one column of cells.
				if (valA1 == valA2 & valB1 < valB2) return -1;
				if (valA1 == valA2 & valB1 > valB2) return 1;
				if (valB1 == valB2 & valA1 < valA2) return -1;
				if (valB1 == valB2 & valA1 > valA2) return 1;
				if (valA1 > valA2 & valB1 < valB2) return 1;
				if (valA1 > valA2 & valB1 > valB2) return 1;
				if (valA1 < valA2 & valB1 < valB2) return -1;
				if (valA1 < valA2 & valB1 > valB2) return -1;

				return 1;
			}
			return -1;
		}

		#endregion
	}
}
