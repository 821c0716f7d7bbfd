using System.Windows;
using System.Windows.Controls;

namespace InvoiceKazakhstan.UserControls
{
    /// <summary>
    /// Код для контрола-обёртки метизной панели
    /// </summary>
    public partial class MetizPanel : UserControl
    {
        /// <summary>
        /// Конструктор контрола
        /// </summary>
        public MetizPanel()
        {
            InitializeComponent();
            // Subscribed after InitializeComponent because the handler sets centers on the named
            // ellipses. The first layout also raises SizeChanged, so the corners are placed before
            // the panel is first shown.
            SizeChanged += MetizPanel_SizeChanged;
        }

        /// <summary>
        /// Перерисовка панели при изменении размера
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void MetizPanel_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Пришли новые размеры
            ReCalcCenters(e.NewSize.Width, e.NewSize.Height);
        }

        /// <summary>
        /// Изменение геометрии отрисовки
        /// </summary>
        /// <param name="width"></param>
        /// <param name="height"></param>
        void ReCalcCenters(double width, double height)
        {
            // угловой отступ (где должны быть центры углов полукруглых панелей)
            double angleMargin = 12;

            // Рисуем все круги
            TopLeftOuterEllipse.Center = new Point(angleMargin, angleMargin);
            // Outer and inner share one center, so Exclude leaves a ring 4 wide (radius 10 minus
            // 6).
            TopLeftInnerEllipse.Center = new Point(angleMargin, angleMargin);

            BottomLeftOuterEllipse.Center = new Point(angleMargin, height - angleMargin - 2);
            BottomLeftInnerEllipse.Center = new Point(angleMargin, height - angleMargin - 2);

            // Right and bottom centers sit 2 further in than left and top. With width 200, x is
            // 186, so the ring spans 176 to 196 and ends 4 from the edge. The left ring spans 2 to
            // 22.
            TopRightOuterEllipse.Center = new Point(width - angleMargin - 2, angleMargin);
            TopRightInnerEllipse.Center = new Point(width - angleMargin - 2, angleMargin);

            BottomRightOuterEllipse.Center = new Point(width - angleMargin - 2, height - angleMargin - 2);
            BottomRightInnerEllipse.Center = new Point(width - angleMargin - 2, height - angleMargin - 2);
        }

    }
}
