using System;

namespace lib_a2lgen_DN
{
    /// <summary>
    /// Контейнер различных статических функций и переменных.
    /// </summary>
    public static class StaticClass
    {
        /// <summary>
        /// Строковая константа, обозначающая переход на новую строку.
        /// </summary>
        internal static string NewLine = Environment.NewLine;

        /// <summary>
        /// Регулярное выражение при помощи которого определяется является ли строка корректным именем.
        /// </summary>
        internal static string IdentifierPattern = @"^[a-zA-Z_][\w\[\]\.]*";

        /// <summary>
        /// Процедура возвращает рассчитанное нижнее или верхнее значение аксиса.
        /// </summary>
        /// <param name="pLenBit">Требуемый размер элемента.</param>
        /// <param name="pSignedX">Следует ли использовать знаковое значение.</param>
        /// <param name="pMin">Следует возвращать нижнее значение.</param>
        /// <param name="m">Множитель числителя.</param>
        /// <param name="s">Смещение числителя.</param>
        /// <param name="gs">Множитель знаменателя.</param>
        /// <param name="n">Смещение знаменателя.</param>
        /// <returns>Рассчитанное значение аксиса.</returns>
        static internal double ComputeBoundedRatio(int pLenBit, bool pSignedX, bool pMin, double m, double s, double gs, double n)
        {
            double mret = 0;//maximal value
            double sret = 0;//minmal value
            double ret = 0;
            double division = 0;
            double m1 = 0;

            double min, max;
            // An unsupported byte size yields 0 and 0, so every ratio is then taken at raw value
            // 0.
            GetIntegerBounds(pLenBit, pSignedX, out min, out max);
            double lBMin = min, lBMax = max;
            if (gs != 0)
            {
                m1 = -n / gs;
            }
            else
            {
                // When gs is zero, m1 is never used as a pole. The first branch below catches gs
                // == 0 before m1 is looked at.
                m1 = 0;
            }
            // This is zero only when m1 is a whole number. Negative values also work, because
            // Floor rounds toward negative infinity.
            division = m1 - (Math.Floor(m1));

            // The denominator raw*gs + n is zero at raw = m1 = -n/gs. If m1 is fractional, outside
            // the integer range, or gs is zero, no integer raw value hits that pole, so the plain
            // range ends are used.
            if (gs == 0 || division != 0 || division == 0 && ((m1 < lBMin) || (m1 > lBMax)))
            {
                sret = (lBMin * m + (s)) / (lBMin * gs + (n));
                mret = (lBMax * m + (s)) / (lBMax * gs + (n));
            }
            else if (division == 0 && m1 > lBMin && m1 < lBMax)
            {
                sret = (((m1 - 1) * m) + s) / ((m1 - 1) * gs + n);
                mret = (((m1 + 1) * m) + s) / ((m1 + 1) * gs + n);
            }
            else if (m1 == lBMax)
            {
                sret = (lBMin * m + s) / (lBMin * gs + n);
                mret = ((lBMax - 1) * m + s) / ((lBMax - 1) * gs + n);
            }
            else if (m1 == lBMin)
            {
                sret = ((lBMin + 1) * m + s) / ((lBMin + 1) * gs + n);
                mret = (lBMax * m + s) / (lBMax * gs + n);
            }

            if (pMin)
            {
                //Minimal value
                ret = sret;
            }
            else
            {
                //maximal value
                ret = mret;
            }
            return ret;
        }

        /// <summary>
        /// Процедура определяет по размеру константы в байтах её минимальное и максимальное значение.
        /// </summary>
        /// <param name="pLenBit">Размер константы в байтах.</param>
        /// <param name="pSignedX">Признак знаковости константы.</param>
        /// <param name="ret_min">Минимальное значение константы.</param>
        /// <param name="ret_max">Максимальное значение константы.</param>
        static internal void GetIntegerBounds(int pLenBit, bool pSignedX, out double ret_min, out double ret_max)
        {
            switch (pLenBit)
            {
                case 1:
                    if (pSignedX == false)
                    {
                        ret_max = 255;
                    }
                    else
                    {
                        ret_max = 127;
                    }
                    if (pSignedX == false)
                    {
                        ret_min = 0;
                    }
                    else
                    {
                        ret_min = -128;
                    }
                    break;
                case 2:
                    if (pSignedX == false)
                    {
                        ret_max = 65535;
                    }
                    else
                    {
                        ret_max = 32767;
                    }
                    if (pSignedX == false)
                    {
                        ret_min = 0;
                    }
                    else
                    {
                        ret_min = -32768;
                    }
                    break;
                case 4:
                    if (pSignedX == false)
                    {
                        ret_max = 4294967295;
                    }
                    else
                    {
                        ret_max = 2147483647;
                    }
                    if (pSignedX == false)
                    {
                        ret_min = 0;
                    }
                    else
                    {
                        ret_min = -2147483648;
                    }
                    break;
                case 8:
                    if (pSignedX == false)
                    {
                        ret_max = 18446744073709551615;
                    }
                    else
                    {
                        ret_max = 9223372036854775807;
                    }
                    if (pSignedX == false)
                    {
                        ret_min = 0;
                    }
                    else
                    {
                        ret_min = -9223372036854775808;
                    }
                    break;
                // Only sizes 1, 2, 4 and 8 bytes are known. Any other size gives an empty range of
                // 0..0.
                default:
                    ret_min = 0;
                    ret_max = 0;
                    break;
            }
        }
    }

    /// <summary>
    /// Класс сортирует массив строк при помощи алгоритма QuickSort.
    /// </summary>
    public class StringQuickSort
    {
        /// <summary>
        /// Метод является начальной точной для сортировки массива.
        /// Упорядочивает массив на месте.
        /// </summary>
        /// <param name="arr">Массив сортируемых элементов.</param>
        /// <param name="start">Начальный индекс элемента из которого начинается сортировка.</param>
        /// <param name="end">Индекс элемента на котором сортировка заканчивается.</param>
        public static void quicksort(string[] arr, int start, int end)
        {
            // A range of zero or one element is already sorted. A start greater than end also
            // stops the recursion.
            if (start < end)
            {
                int piv_ind = partition(arr, start, end);
                // The pivot at piv_ind is already in place, so it is left out of both halves.
                quicksort(arr, start, piv_ind - 1);
                quicksort(arr, piv_ind + 1, end);
            }
        }

        /// <summary>
        /// Метод разбивает диапазон массива относительно опорного элемента.
        /// </summary>
        /// <param name="arr">Массив сортируемых элементов.</param>
        /// <param name="start">Начальный индекс элемента из которого начинается сортировка.</param>
        /// <param name="end">Индекс элемента на котором сортировка заканчивается.</param>
        /// <returns>Итоговую позицию опорного элемента.</returns>
        private static int partition(string[] arr, int start, int end)
        {
            // The last element of the range is the pivot, so the scan covers start..end-1 only.
            int i = start, j = end - 1;
            int pivInd = end; //Точка опоры
            while (i <= j)
            {
                // String.Compare here uses the current culture, so the resulting order follows
                // culture rules rather than ordinal order.
                while ((i < end) && (String.Compare(arr[i], arr[pivInd]) < 0)) { i++; }

                // The bound j > start keeps the scan inside the range when every element is
                // greater than the pivot.
                while ((j > start) && (String.Compare(arr[j], arr[pivInd]) > 0)) { j--; }

                // Once the indices meet or cross, everything left of i is no greater than the
                // pivot.
                if (i < j)
                {
                    string temp = arr[i];
                    arr[i] = arr[j];
                    arr[j] = temp;
                    // Moving both indices after the swap keeps equal elements from swapping back
                    // and forth forever.
                    i++;
                    j--;
                }
                else
                {
                    break;
                }
            }
            // Swapping the pivot into position i puts it in its final sorted place, and that index
            // is what quicksort splits on.
            string tmp = arr[pivInd];
            arr[pivInd] = arr[i];
            arr[i] = tmp;
            return i;
        }
    }
}
