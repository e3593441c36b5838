/*
 * Empty model for the licences screen; it holds no state.
 */
using System.Windows;

namespace FullConvert.ViewModels
{
    class LicensesViewModel : NotifyingModel
    {
        public LicensesViewModel()
        {

        }
    }

}
