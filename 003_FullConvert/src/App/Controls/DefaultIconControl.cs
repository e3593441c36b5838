/*
 * Icon label that sets its icon from a string resource when constructed.
 */
namespace App.Controls {
    public sealed class DefaultIconControl : IconLabel {
        
        public DefaultIconControl() {
            Icon = StringResources.GetString(-1029258593);
        }
        
    }
}
