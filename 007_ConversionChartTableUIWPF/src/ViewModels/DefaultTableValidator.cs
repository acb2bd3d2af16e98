using System.Collections.Generic;
using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
using ConversionChartTable.ViewModel.Common.Interfaces;

namespace ConversionChartTable.UI.WPF.ViewModels
{
    /// <summary>
    /// A table is valid when it has at least MinimumRowCount rows, every row holds both values, the
    /// sensor values rise strictly (no two points at one position) and the converted values never
    /// fall. The first row that breaks a rule is reported.
    /// </summary>
    public class DefaultTableValidator : ITableValidator
    {
        protected int MinimumRowCount { get; set; } = 2;

        public bool ValidateTable(List<IConversionItem> rows, out eTableValidatorError err, out int rowIndex, out IConversionItem wrongItem)
        {
            err = eTableValidatorError.None;
            rowIndex = int.MinValue;
            wrongItem = null;

            for (int i = 0; i < rows.Count && err == eTableValidatorError.None; i++)
            {
                IConversionItem row = rows[i];
                IConversionItem previous = i > 0 ? rows[i - 1] : null;
                if (!row.Unit.HasValue || !row.ConvertedValue.HasValue)
                {
                    err = eTableValidatorError.InvalidaPoint;
                }
                else if (previous != null && previous.Unit >= row.Unit)
                {
                    err = eTableValidatorError.ValueTooHigh;
                }
                else if (previous != null && previous.ConvertedValue > row.ConvertedValue)
                {
                    err = eTableValidatorError.ConvertedValueTooHigh;
                }

                if (err != eTableValidatorError.None)
                {
                    rowIndex = i;
                    wrongItem = row;
                }
            }

            if (err == eTableValidatorError.None && rows.Count < MinimumRowCount)
            {
                err = eTableValidatorError.TooFewRows;
            }

            return err == eTableValidatorError.None;
        }
    }
}
