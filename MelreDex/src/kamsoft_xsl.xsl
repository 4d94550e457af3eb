<!--
  Transformata faktury Kamsoft (OSOZ-EDI) do HTML. fs_KamsoftXML (Form1.9.vb) wstawia przed
  dokumentem otwierający znacznik xsl:stylesheet (prefiks ksx = http://www.ks-ewd.pl/osoz-edi)
  i xsl:output, a tekst tego pliku dopisuje po dokumencie; plik zamyka więc arkusz.
-->
<xsl:template match="/">
  <html xsl:exclude-result-prefixes="ksx ds">
    <head>
      <title>Faktura <xsl:value-of select="//ksx:faktura/ksx:naglowek/ksx:nr-faktury"/></title>
      <style type="text/css">
        body { font-family: Arial, Helvetica, sans-serif; font-size: 10pt; }
        table { border-collapse: collapse; margin-bottom: 12px; }
        th, td { border: 1px solid #808080; padding: 2px 6px; vertical-align: top; }
        th { background-color: #e0e0e0; }
        td.kw { text-align: right; }
        table.bez td { border: none; }
      </style>
    </head>
    <body>
      <xsl:for-each select="//ksx:faktura">
        <xsl:variable name="n" select="ksx:naglowek"/>
        <h2>
          <xsl:choose>
            <xsl:when test="$n/ksx:czy-korekta = 'T'">Korekta faktury </xsl:when>
            <xsl:otherwise>Faktura </xsl:otherwise>
          </xsl:choose>
          <xsl:value-of select="$n/ksx:nr-faktury"/>
        </h2>
        <table class="bez">
          <tr><td>Data wystawienia:</td><td><xsl:value-of select="substring($n/ksx:data-wystawienia, 1, 10)"/></td></tr>
          <tr><td>Data sprzedaży:</td><td><xsl:value-of select="$n/ksx:data-sprzedazy"/></td></tr>
          <tr><td>Termin płatności:</td><td><xsl:value-of select="$n/ksx:termin-platnosci"/></td></tr>
          <tr><td>Forma płatności:</td><td><xsl:value-of select="$n/ksx:forma-platnosci"/></td></tr>
          <tr><td>Waluta:</td><td><xsl:value-of select="$n/ksx:waluta"/></td></tr>
          <xsl:if test="$n/ksx:czy-korekta = 'T'">
            <tr><td>Do faktury:</td><td><xsl:value-of select="$n/ksx:nr-faktury-oryginalu"/></td></tr>
            <tr><td>Podstawa korekty:</td><td><xsl:value-of select="$n/ksx:podstawa-korekty"/></td></tr>
          </xsl:if>
          <xsl:if test="$n/ksx:uwagi">
            <tr><td>Uwagi:</td><td><xsl:value-of select="$n/ksx:uwagi"/></td></tr>
          </xsl:if>
        </table>

        <table>
          <tr><th>Sprzedawca</th><th>Nabywca</th><th>Odbiorca</th></tr>
          <tr>
            <td><xsl:apply-templates select="//ksx:kontrahent[ksx:id-knt = $n/ksx:id-knt-sprzedawcy][1]"/></td>
            <td><xsl:apply-templates select="//ksx:kontrahent[ksx:id-knt = $n/ksx:id-knt-nabywcy][1]"/></td>
            <td><xsl:apply-templates select="//ksx:kontrahent[ksx:id-knt = $n/ksx:id-knt-odbiorcy][1]"/></td>
          </tr>
        </table>

        <table>
          <tr>
            <th>Lp</th><th>Nazwa</th><th>PKWiU</th><th>Ilość</th><th>J.m.</th><th>Cena netto</th>
            <th>VAT</th><th>Wartość netto</th><th>Wartość VAT</th><th>Wartość brutto</th>
          </tr>
          <xsl:for-each select="ksx:pozycje/ksx:pozycja">
            <xsl:variable name="tw" select="//ksx:towar[ksx:id-towaru = current()/ksx:id-towaru][1]"/>
            <tr>
              <td class="kw"><xsl:value-of select="ksx:nr-poz-faktury"/></td>
              <td><xsl:value-of select="$tw/ksx:nazwa"/></td>
              <td><xsl:value-of select="ksx:pkwiu"/></td>
              <td class="kw"><xsl:value-of select="ksx:ilosc"/></td>
              <td><xsl:value-of select="ksx:jednostka-miary"/></td>
              <td class="kw"><xsl:value-of select="ksx:cena-netto"/></td>
              <td><xsl:value-of select="ksx:stawka-vat"/></td>
              <td class="kw"><xsl:value-of select="ksx:wartosc-netto"/></td>
              <td class="kw"><xsl:value-of select="ksx:wartosc-vat"/></td>
              <td class="kw"><xsl:value-of select="ksx:wartosc-brutto"/></td>
            </tr>
          </xsl:for-each>
        </table>

        <table>
          <tr><th>Stawka VAT</th><th>Wartość netto</th><th>Wartość VAT</th><th>Wartość brutto</th></tr>
          <xsl:for-each select="ksx:podsumowanie/ksx:stawki/ksx:stawka">
            <tr>
              <td><xsl:value-of select="ksx:stawka-vat"/></td>
              <td class="kw"><xsl:value-of select="ksx:wartosc-netto"/></td>
              <td class="kw"><xsl:value-of select="ksx:wartosc-vat"/></td>
              <td class="kw"><xsl:value-of select="ksx:wartosc-brutto"/></td>
            </tr>
          </xsl:for-each>
          <tr>
            <th>Razem</th>
            <th class="kw"><xsl:value-of select="$n/ksx:wartosc-netto"/></th>
            <th class="kw"><xsl:value-of select="$n/ksx:wartosc-vat"/></th>
            <th class="kw"><xsl:value-of select="$n/ksx:wartosc-brutto"/></th>
          </tr>
        </table>
      </xsl:for-each>
    </body>
  </html>
</xsl:template>

<xsl:template match="ksx:kontrahent">
  <div xsl:exclude-result-prefixes="ksx ds">
    <b><xsl:value-of select="ksx:nazwa"/></b><br/>
    <xsl:if test="ksx:ulica or ksx:nr-domu">
      <xsl:value-of select="concat(ksx:ulica, ' ', ksx:nr-domu)"/>
      <xsl:if test="ksx:nr-lokalu"><xsl:value-of select="concat('/', ksx:nr-lokalu)"/></xsl:if><br/>
    </xsl:if>
    <xsl:if test="ksx:kod-pocztowy or ksx:miejscowosc">
      <xsl:value-of select="concat(ksx:kod-pocztowy, ' ', ksx:miejscowosc)"/><br/>
    </xsl:if>
    <xsl:if test="ksx:nip"><xsl:value-of select="concat('NIP: ', ksx:nip)"/><br/></xsl:if>
    <xsl:for-each select="ksx:konta/ksx:konto">
      <xsl:value-of select="concat(ksx:bank-nazwa, ' ', ksx:bank-nr-konta)"/><br/>
    </xsl:for-each>
  </div>
</xsl:template>
</xsl:stylesheet>
