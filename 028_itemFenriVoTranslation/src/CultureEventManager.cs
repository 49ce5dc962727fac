/*
 * Relays the translation engine's CultureChanged event through WPF's weak event pattern, so a
 * listener is not kept alive only because the engine holds it. Add and Remove register handlers
 * with the current Engine as source, the base class calls StartListening to attach to the engine,
 * and DeliverEvent passes each change on to the handlers still alive.
 */
using System;
using System.Windows;

namespace item.FenriVo.Translation {
  public class CultureEventManager : WeakEventManager {

    /// <summary>
    /// Read from the WeakEventManager table, and created and stored there on first use.
    /// </summary>
    private static CultureEventManager Instance {
      get {
        var managerType = typeof(CultureEventManager);
        var manager = (CultureEventManager)GetCurrentManager(managerType);
        if(manager == null) {
          manager = new CultureEventManager();
          SetCurrentManager(managerType, manager);
        }
        return manager;
      }
    }

    protected override void StartListening(object source) {
      if(TranslationEngine.Engine != null) {
        TranslationEngine.Engine.CultureChanged += OnCultureChanged;
      }
    }

    protected override void StopListening(object source) {
      if(TranslationEngine.Engine != null) {
        TranslationEngine.Engine.CultureChanged -= OnCultureChanged;
      }
    }

    private void OnCultureChanged(object sender, EventArgs args) {
      DeliverEvent(sender, args);
    }

    public static void Add(EventHandler handler) {
      var engine = TranslationEngine.Engine;
      if(handler != null) {
        Instance.ProtectedAddHandler(engine, handler);
      }
    }

    public static void Remove(EventHandler handler) {
      var engine = TranslationEngine.Engine;
      if(handler != null) {
        Instance.ProtectedRemoveHandler(engine, handler);
      }
    }
  }
}
