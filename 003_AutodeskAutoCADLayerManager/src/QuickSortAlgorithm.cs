/*
 * Sorts an ArrayList range from low to high inclusive, in place and recursively, using the given
 * comparer; partition takes the middle element as pivot, swaps out-of-order pairs from both ends
 * and returns the split index.
 */
using System.Resources;
using System.Collections;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class QuickSortAlgorithm 
	{
		public static void QuickSort(ArrayList a, int low, int high, IComparer comp)
		{
			if (high > low)
			{
				int index = partition(a, low, high, comp);
				QuickSort(a, low, index-1, comp);
				// The upper call starts at index, not index+1, so the split element is included in
				// the right half.
				QuickSort(a, index, high, comp);
			}
		}

		private static int partition(ArrayList a, int low, int high, IComparer comp)
		{
			int left = low;
			int right = high;
			int index = (left+right) / 2;;

			object pivot = a[index];
			do 
			{
				while (left < right)
				{
					// scan from left (low) for value greater then pivot
					if (comp.Compare(a[left], pivot) > 0)
						break;
					left++;
				}
				while (left < right)
				{
					// scan from right (high) for value less then pivot
					if (comp.Compare(pivot, a[right]) >= 0)
						break;
					right--;
				}
				if (left < right)
				{
					//  swap elements
					object tmp = a[left]; 
					a[left] = a[right];
					a[right] = tmp;
					// Keeps index pointing at the pivot's slot when the pivot itself is swapped.
					if (index == right)
						index = left;
				}
			} while (left < right);

			if (comp.Compare(a[right], pivot) < 0)
			{
				a[index] = a[right];
				a[right] = pivot;
			}

			return right;
		}

	}
}
