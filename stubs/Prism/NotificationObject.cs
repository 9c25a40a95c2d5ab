// Stands in for Prism 4's Microsoft.Practices.Prism.ViewModel.NotificationObject: only the members
// 004's view models call (INotifyPropertyChanged and RaisePropertyChanged(() => Property)).
namespace Microsoft.Practices.Prism.ViewModel
{
    using System;
    using System.ComponentModel;
    using System.Linq.Expressions;

    public abstract class NotificationObject : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged<T>(Expression<Func<T>> propertyExpression)
        {
            // Fields pass here too; Prism 4 throws unless the expression names an instance
            // property.
            var member = propertyExpression.Body as MemberExpression;
            if (member == null)
            {
                throw new ArgumentException("The expression must name a property, as in () => Property.", "propertyExpression");
            }

            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(member.Member.Name));
            }
        }
    }
}
