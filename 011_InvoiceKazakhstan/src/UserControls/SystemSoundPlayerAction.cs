using System;
using System.Media;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

/// <summary>
/// Управляющие элементы и классы вспомогательной визуализации
/// </summary>
namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Описывает триггерное действие на кнопку для воспроизведения стандартного системного звука
    /// </summary>
    public class SystemSoundPlayerAction : TriggerAction<Button>
    {
        /// <summary>
        /// Выбранный системный звук
        /// </summary>
        public SystemSound SystemSound
        {
            // Defaults to null through the property metadata. Invoke throws whenever the trigger
            // fires while this is still unset, so a sound has to be assigned before the button is
            // used.
            get { return (SystemSound)GetValue(SystemSoundProperty); }
            set { SetValue(SystemSoundProperty, value); }
        }

        /// <summary>
        /// Связанное свойство для звука
        /// </summary>
        public static readonly DependencyProperty SystemSoundProperty =
            DependencyProperty.Register("SystemSound", typeof(SystemSound), typeof(SystemSoundPlayerAction), new UIPropertyMetadata(null));

        /// <summary>
        /// Инициализация вызова действия
        /// </summary>
        /// <param name="parameter">Параметр для вызова</param>
        protected override void Invoke(object parameter)
        {
            // Нет звука
            if (SystemSound == null) throw new Exception("No system sound was specified");

            // Начало воспроизведения
            SystemSound.Play();
        }

    }
}
