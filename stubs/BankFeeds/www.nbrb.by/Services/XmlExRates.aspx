<?xml version="1.0" encoding="utf-8"?>
<DailyExRates Date="12/15/2026">
<Currency Id="431"><NumCode>840</NumCode><CharCode>USD</CharCode><Scale>1</Scale><Name>Доллар США</Name><Rate>2.9534</Rate></Currency>
<Currency Id="451"><NumCode>978</NumCode><CharCode>EUR</CharCode><Scale>1</Scale><Name>Евро</Name><Rate>3.2011</Rate></Currency>
<Currency Id="456"><NumCode>643</NumCode><CharCode>RUB</CharCode><Scale>100</Scale><Name>Российских рублей</Name><Rate>3.1944</Rate></Currency>
</DailyExRates>
