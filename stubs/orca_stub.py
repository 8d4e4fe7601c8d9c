#!/usr/bin/env python3
"""Stand-in for the ORCA server's web API (API01rv2 / ORCA11), for running and testing ObneBex here.

Listens on 127.0.0.1 only. Basic authentication with the user and password of its settings file
(401 otherwise); patients from its data file. Serves the calls that ObneBex names
(Cls_OrcaWebApi.Get_ApiRequestTypeToApiUrl):
  GET  /api01rv2/patientgetv2?id=N             patientinfores
  POST /orca11/acceptmodv2?class=01|02         acceptreq -> acceptres (register / cancel)
  POST /api01rv2/patientlst1v2?class=01        patientlst1req -> patients updated in the dates
  POST /api01rv2/patientlst2v2                 patientlst2req -> the listed patients
Any other path: 404.

    python3 stubs/orca_stub.py PORT [--settings FILE] [--patients FILE]
"""
import argparse, base64, datetime, json, os, sys, threading
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qs
from xml.sax.saxutils import escape

HERE = os.path.dirname(os.path.abspath(__file__))
SUMMARY = ('Patient_ID', 'WholeName', 'WholeName_inKana', 'BirthDate', 'Sex', 'UpdateDate')


def element(name, value):
    """ORCA's XML form: strings as type="string", objects as records, lists as arrays of _child."""
    if isinstance(value, dict):
        inner = ''.join(element(k, v) for k, v in value.items())
        return f'<{name} type="record">{inner}</{name}>'
    if isinstance(value, list):
        inner = ''.join(element(name + '_child', v) for v in value)
        return f'<{name} type="array">{inner}</{name}>'
    return f'<{name} type="string">{escape(str(value))}</{name}>'


def reply(record, result, message, body):
    now = datetime.datetime.now()
    head = {'Information_Date': now.strftime('%Y-%m-%d'), 'Information_Time': now.strftime('%H:%M:%S'),
            'Api_Result': result, 'Api_Result_Message': message}
    return ('<?xml version="1.0" encoding="UTF-8"?>\n<xmlio2>' +
            element(record, {**head, **body}) + '</xmlio2>\n')


class Orca:
    def __init__(self, patients):
        self.patients = {p['Patient_ID']: p for p in patients}
        self.acceptances = {}
        self.lock = threading.Lock()

    def patient(self, patient_id):
        return self.patients.get(patient_id.zfill(5)) if patient_id else None

    def patientget(self, query, _):
        patient = self.patient(query.get('id', [''])[0])
        if patient is None:
            return reply('patientinfores', '10', '患者番号に該当する患者が存在しません', {})
        return reply('patientinfores', '00', '処理終了', {'Patient_Information': patient})

    def acceptmod(self, query, req):
        req = req.find('.//acceptreq')
        get = lambda tag: (req.findtext(tag) or '').strip() if req is not None else ''
        patient = self.patient(get('Patient_ID'))
        if patient is None:
            return reply('acceptres', '10', '患者番号に該当する患者が存在しません', {})
        info = {k: patient[k] for k in SUMMARY[:5]}
        with self.lock:
            if query.get('class', ['01'])[0] == '02':
                accepted = self.acceptances.get(get('Acceptance_Id'))
                if accepted is None or accepted['Patient_ID'] != patient['Patient_ID']:
                    return reply('acceptres', '21', '受付が存在しません', {'Patient_Information': info})
                del self.acceptances[get('Acceptance_Id')]
                return reply('acceptres', '00', '受付取消終了', {**accepted, 'Patient_Information': info})
            now = datetime.datetime.now()
            accepted = {'Acceptance_Date': get('Acceptance_Date') or now.strftime('%Y-%m-%d'),
                        'Acceptance_Time': get('Acceptance_Time') or now.strftime('%H:%M:%S'),
                        'Acceptance_Id': '%05d' % (len(self.acceptances) + 1),
                        'Department_Code': get('Department_Code'), 'Physician_Code': get('Physician_Code'),
                        'Patient_ID': patient['Patient_ID']}
            while accepted['Acceptance_Id'] in self.acceptances:
                accepted['Acceptance_Id'] = '%05d' % (int(accepted['Acceptance_Id']) + 1)
            self.acceptances[accepted['Acceptance_Id']] = accepted
        body = {k: v for k, v in accepted.items() if k != 'Patient_ID'}
        return reply('acceptres', '00', '受付登録終了', {**body, 'Patient_Information': info})

    def patientlst1(self, _, req):
        start = (req.findtext('.//Base_StartDate') or '').strip()
        end = (req.findtext('.//Base_EndDate') or '').strip() or '9999-12-31'
        found = [{k: p[k] for k in SUMMARY} for p in self.patients.values() if start <= p['UpdateDate'] <= end]
        if not found:
            return reply('patientlst1res', '21', '対象がありません', {})
        return reply('patientlst1res', '00', '処理終了', {'Target_Patient_Count': '%03d' % len(found),
                                                        'Patient_Information': found})

    def patientlst2(self, _, req):
        ids = [e.text.strip() for e in req.iter('Patient_ID') if e.text]
        found = [{k: p[k] for k in SUMMARY} for p in map(self.patient, ids) if p]
        if not found:
            return reply('patientlst2res', '10', '患者番号に該当する患者が存在しません', {})
        return reply('patientlst2res', '00', '処理終了', {'Target_Patient_Count': '%03d' % len(found),
                                                        'Patient_Information': found})


def handler(orca, user, password):
    routes = {('GET', '/api01rv2/patientgetv2'): orca.patientget,
              ('POST', '/orca11/acceptmodv2'): orca.acceptmod,
              ('POST', '/api01rv2/patientlst1v2'): orca.patientlst1,
              ('POST', '/api01rv2/patientlst2v2'): orca.patientlst2}
    expected = 'Basic ' + base64.b64encode(f'{user}:{password}'.encode()).decode()

    class Handler(BaseHTTPRequestHandler):
        def answer(self, status, text, extra=()):
            data = text.encode('utf-8')
            self.send_response(status)
            self.send_header('Content-Type', 'application/xml; charset=UTF-8')
            self.send_header('Content-Length', str(len(data)))
            for header in extra:
                self.send_header(*header)
            self.end_headers()
            self.wfile.write(data)

        def serve(self, method):
            url = urlsplit(self.path)
            length = int(self.headers.get('Content-Length') or 0)
            body = self.rfile.read(length) if length else b''
            route = routes.get((method, url.path))
            if route is None:
                return self.answer(404, 'Not Found')
            if self.headers.get('Authorization') != expected:
                return self.answer(401, 'Unauthorized', [('WWW-Authenticate', 'Basic realm="ORCA"')])
            try:
                request = ET.fromstring(body) if body.strip() else ET.Element('data')
            except ET.ParseError:
                return self.answer(400, 'Bad Request')
            self.answer(200, route(parse_qs(url.query), request))

        def do_GET(self):
            self.serve('GET')

        def do_POST(self):
            self.serve('POST')

    return Handler


def main():
    parser = argparse.ArgumentParser(description='ORCA web API stand-in')
    parser.add_argument('port', type=int)
    parser.add_argument('--settings', default=os.path.join(HERE, 'orca_settings.json'))
    parser.add_argument('--patients', default=os.path.join(HERE, 'orca_patients.json'))
    args = parser.parse_args()
    with open(args.settings, encoding='utf-8') as f:
        settings = json.load(f)
    with open(args.patients, encoding='utf-8') as f:
        orca = Orca(json.load(f))
    server = ThreadingHTTPServer(('127.0.0.1', args.port), handler(orca, settings['user'], settings['password']))
    print(f'ORCA stand-in on http://127.0.0.1:{args.port}/', flush=True)
    server.serve_forever()


if __name__ == '__main__':
    sys.exit(main())
