/*
 * Binds one gauge shape and its options to an IGaugeCalculatorType. It forwards Get_B and Get_H to
 * that object with the stored pair, so callers can run the B and H steps without passing the data
 * each time.
 */
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Interfaces;
using GALTERIX.Gauge.Models;

namespace GALTERIX.Gauge.Common
{
    public class GaugeCalculator : IGaugeCalculator
    {
        readonly GaugeOptions _gaugeOptions;
        readonly GaugeShape _gaugeShape;
        readonly IGaugeCalculatorType _gaugeCalculator;

        public GaugeCalculator(GaugeOptions gaugeOptions, GaugeShape gaugeShape, IGaugeCalculatorType gaugeCalculator)
        {
            _gaugeOptions = gaugeOptions;
            _gaugeShape = gaugeShape;

            _gaugeCalculator = gaugeCalculator;
        }
        public void Get_B()
        {
            _gaugeCalculator.Get_B(_gaugeShape, _gaugeOptions);
        }
        public void Get_H()
        {
            _gaugeCalculator.Get_H(_gaugeShape, _gaugeOptions);
        }
    }
}
