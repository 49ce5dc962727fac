/*
 * Wraps a value with a throttled input. Writes to Value apply at once. The first write to
 * ThrottledValue also applies at once and starts a DispatcherTimer, and later writes only update
 * ThrottledValue until a tick copies them into Value.
 */
using System;
using System.Collections.Generic;
using System.Windows.Threading;
using System.Linq.Expressions;

using TriniDat.AFW.Shared;

namespace  item.FenriVo.Wpf.ViewModels
{
  public class ThrottledProperty<T> : WpfModel
  {
    private T _currentValue;
    private T _throttledValue;

    private DispatcherTimer _timer;
    
    public T Value
    {
      get => _currentValue;
      set => SetValue(value);
    }

    public T ThrottledValue
    {
      get => _throttledValue;
      set => SetThrottledValue(value);
    }

    public ThrottledProperty(int interval)
    {
      _timer = new DispatcherTimer
      {
        Interval = TimeSpan.FromMilliseconds(interval),
      };

      _timer.Tick += TimerElapsed;
    }

    public void SetValue(T value)
    {
      _currentValue = value;
      // Setting both fields together means a direct write also drops any pending throttled value.
      _throttledValue = value;

      OnPropertyChanged(() => Value);
      OnPropertyChanged(() => ThrottledValue);
    }
    
    private void SetThrottledValue(T value)
    {
      if (_timer.IsEnabled)
      {
        _throttledValue = value;
        OnPropertyChanged(() => ThrottledValue);
      }
      else
      {
        SetValue(value);
        // The timer runs until a tick finds no pending change, so writes until then wait for a tick.
        _timer.Start();
      }
    }
    
    private void TimerElapsed(object sender, EventArgs e)
    {
      // Example: writes 1, 2 and 3 within one interval apply 1 at once and 3 at the next tick. The
      // tick after that finds the fields equal and stops the timer.
      if (!EqualityComparer<T>.Default.Equals(_throttledValue, _currentValue))
      {
        SetValue(_throttledValue);
      }
      else
      {
        _timer.Stop();
      }
    }
  }
}
